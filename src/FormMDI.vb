' Declares the main window's menu bar, toolbar, file dialogs and status label, plus a few public
' and private flags, and builds and tears them down. The constructor runs InitializeComponent
' before anything else, and Dispose releases the component container before the base Form disposes
' itself. Because every control field is declared WithEvents, handler methods in other parts of
' the class can bind to them with Handles clauses, and the Friend access lets other code in the
' same assembly reach the controls directly.
Option Explicit On
Option Strict On

Imports System.Deployment.Application
Imports System.IO
Imports System.Resources

Partial Public Class FormMDI
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the components that must be disposed with the form; Dispose only touches it when it is
    ''' not Nothing.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' The dialogs are fields rather than locals, so their settings, such as a chosen folder,
    ''' survive between uses for the lifetime of the form.
    ''' </summary>
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents undoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents redoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents copyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents selectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents customizeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents optionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CalculateForecastToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RunMonteCarloToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasswordsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AllowedFilesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WindowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CascadeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents contentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents indexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents searchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents aboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TestToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' ToolStrip1 is the toolbar strip, separate from MenuStrip1; its buttons are independent
    ''' controls, so enabling a menu item does not by itself change a button.
    ''' </summary>
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents NewToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents OpenForecastToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveForecastToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CalculateForecastToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RunMonteCarloToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents DisclaimerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LicenseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RegistrationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TestVersionStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MonteCarlo1MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MonteCarlo2MenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WDRMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TaxLawMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TraceErrorMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VideoTutorialsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UserQAMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DoubleClickMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LabelRunningTests As System.Windows.Forms.Label

    ''' <summary>
    ''' Public fields can be read and changed by any code holding the form; this flag starts False.
    ''' </summary>
    Public SourceRankConversionDone As Boolean
    ''' <summary>
    ''' Starts as an empty string, so the field is never Nothing until assigned.
    ''' </summary>
    Public MigratedObjectNamesMsg As String = ""
    Public FormErrorNotice As FormNotices

    ''' <summary>
    ''' Starts True, so code that checks it treats the splash as showing until it is cleared.
    ''' </summary>
    Public SplashActive As Boolean = True
    Private SkipsLogin As Boolean = False
    ''' <summary>
    ''' WithEvents lets methods handle this object's events through Handles clauses; it stays
    ''' Nothing, and raises no events, until an instance is assigned.
    ''' </summary>
    Private WithEvents myMruList As MruList



    ''' <summary>
    ''' Windows sends WM_ENDSESSION, value &amp;H16 (22), when the user session is ending, for
    ''' example at log-off or shutdown.
    ''' </summary>
    Private Const WM_ENDSESSION As Integer = &H16

    Private exampleFileName As String = ""      'file name of Example 8 used for resetting decision rules button  6.6.9.0
    ''' <summary>
    ''' Starts False.
    ''' </summary>
    Private OSexit As Boolean = False
    Private DRFlag As Boolean = False           'used to turn on/off decision rules button and menu item
    Private DoubleClickInstructsCheckStateIndeterminate As Boolean = False
    Private OkToDisableReadTrace As Boolean = False     ' allowed to disable read trace only when entering new code with trace on
    Private ExampleTimeShifted As Boolean = False       ' flag to indicate that example 8 has been time-shifted

    ''' <summary>
    ''' DebuggerNonUserCode makes the debugger step over this constructor.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Standard dispose pattern: disposing is True for an explicit Dispose call and False for a
    ''' finalizer call.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit dispose; during finalization they
        ' may already be finalized and must not be touched.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Always runs, in both cases, so that Form can release its own window handle and child
        ' controls.
        MyBase.Dispose(disposing)
    End Sub

End Class

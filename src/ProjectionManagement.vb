''' <summary>
''' Shortfall rank of one payout source for a year. It can be edited with undo through
''' IEditableObject and sorted by the shared RankSortTarget.
''' </summary>
Public Class SourceRank
    Implements System.ComponentModel.IEditableObject
    Implements System.IComparable

    Private m_Year As Integer
    Private m_Asset As Object = Nothing
    Private m_AssetTitle As String
    Private m_DefaultRank As Decimal
    Private m_AssignedRank As Decimal
    Private m_PendingRank As Decimal
    Private m_EditedRank As Decimal
    Private m_DefaultSortIndex As Decimal

    ''' <summary>
    ''' The sort key comes from the shared ModuleSourceRankGUI.RankSortTarget, so it must not change
    ''' during a sort. The assigned-rank target compares the edited Rank, not AssignedRank. NOTARGET
    ''' makes all items compare equal.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        If TypeOf obj Is SourceRank Then
            Dim selectRank As SourceRank = CType(obj, SourceRank)
            Select Case ModuleSourceRankGUI.RankSortTarget
                Case Constants.SortTarget.DEFAULTSHORTFALLRANK
                    Return m_DefaultRank.CompareTo(selectRank.m_DefaultRank)
                Case Constants.SortTarget.ASSIGNEDSHORTFALLRANK
                    Return m_EditedRank.CompareTo(selectRank.m_EditedRank)
                Case Constants.SortTarget.DEFAULTSHORTFALLSORTINDEX
                    Return m_DefaultSortIndex.CompareTo(selectRank.m_DefaultSortIndex)
                Case Constants.SortTarget.NOTARGET
                    Return 0
            End Select
        End If
        ' This is also reached for Nothing, for a non-SourceRank argument, and for any sort target
        ' not listed above.
        Throw New ArgumentException("CompareTo() object parameter is not a correct SourceRank")
    End Function

#Region " Constructors "
    Public Sub New()
    End Sub

    Public Sub New(ByVal Year As Integer, ByRef Asset As Object,
                   Optional ByVal AssetTitle As String = "",
                   Optional ByVal DefaultRank As Integer = 0, Optional ByVal AssignedRank As Integer = 0)
        m_Year = Year
        m_Asset = Asset
        m_AssetTitle = AssetTitle
        m_DefaultRank = DefaultRank
        m_AssignedRank = AssignedRank
        ' Pending and edited ranks start equal to the assigned rank, and the Integer ranks are
        ' widened to Decimal.
        m_PendingRank = AssignedRank
        m_EditedRank = AssignedRank
    End Sub
#End Region


#Region " Properties "
    ''' <summary>
    ''' Rank is the edited value. Changing it leaves AssignedRank as it was.
    ''' </summary>
    <System.ComponentModel.Browsable(True)> Public Property Rank As Decimal
        Get
            Return m_EditedRank
        End Get
        Set(ByVal Value As Decimal)
            m_EditedRank = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public Property Year() As Integer
        Get
            Return m_Year
        End Get
        Set(ByVal Value As Integer)
            m_Year = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property Asset() As Object
        Get
            ' A missing asset is looked up by title on read. If the lookup gives Nothing, it is
            ' tried again on every read.
            If m_Asset Is Nothing Then
                m_Asset = ReturnNamedObject(m_AssetTitle)
            End If
            Return m_Asset
        End Get
        Set(ByVal Value As Object)
            m_Asset = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(True)> Public Property AssetTitle() As String
        Get
            Return m_AssetTitle
        End Get
        Set(ByVal Value As String)
            m_AssetTitle = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(True)> Public Property DefaultRank() As Decimal
        Get
            Return m_DefaultRank
        End Get
        Set(ByVal Value As Decimal)
            m_DefaultRank = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public Property AssignedRank() As Decimal
        Get
            Return m_AssignedRank
        End Get
        Set(ByVal Value As Decimal)
            m_AssignedRank = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property PendingRank() As Decimal
        Get
            Return m_PendingRank
        End Get
        Set(ByVal Value As Decimal)
            m_PendingRank = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public Property DefaultSortIndex As Decimal
        Get
            Return m_DefaultSortIndex
        End Get
        Set(value As Decimal)
            m_DefaultSortIndex = value
        End Set
    End Property

#End Region

#Region " Interface Implementation "
    ' NOTE: We will use an Hashtable to hold temporary copy of the Property-value pairs
    '   while the BeginEdit/EndEdit/CancelEdit scenario
    Private m_OriginalData As Hashtable

    Private m_Editing As Boolean = False
    Private m_IsAddNew As Boolean = False

    ' NOTE: We'll use this to communicate with the bound object when EndEdit occurs
    Public Event CancelAddNew(ByVal sender As SourceRank, ByVal Remove As Boolean)

    ''' <summary>
    ''' Repeated calls while already editing are ignored, so CancelEdit restores the state from the
    ''' first BeginEdit.
    ''' </summary>
    Public Sub BeginEdit() Implements System.ComponentModel.IEditableObject.BeginEdit
        ' Save the current state (only the once)
        If Not Me.m_Editing Then
            ' Flag that we're in editing mode
            Me.m_Editing = True

            ' Save values to a hashtable as we go into edit mode
            Me.m_OriginalData = New Hashtable

            ' Capture properties of current object state using reflection 
            Dim originalProps As System.ComponentModel.PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(Me)
            ' TypeDescriptor returns every public property, including those marked
            ' Browsable(False), so the hidden ranks and Asset are saved too. Reading Asset here
            ' can trigger its title lookup.
            For Each oProp As System.ComponentModel.PropertyDescriptor In originalProps
                ' Store values in a hashtable using the property descriptor 
                ' as the key
                ' Note that the property must have public get/set accessors for this to work
                Me.m_OriginalData.Add(oProp, oProp.GetValue(Me))
            Next
        End If
    End Sub

    Public Sub EndEdit() Implements System.ComponentModel.IEditableObject.EndEdit
        ' We're done editing, changes are considered permanent
        If Me.m_Editing Then
            If Me.m_IsAddNew Then
                ' We've added a new object, but we always call add after EndEdit
                ' Calling our event tells the bound object to remove the object from the list so that
                '  it is not added twice
                ' NOTE: CurrencyManager will simply call EndEdit and add this object itself
                RaiseEvent CancelAddNew(Me, False)
            End If
            ' Dropping the snapshot commits the edit. A later CancelEdit does nothing until
            ' BeginEdit runs again.
            Me.m_OriginalData = Nothing
            Me.m_Editing = False
        End If
    End Sub

    Public Sub CancelEdit() Implements System.ComponentModel.IEditableObject.CancelEdit
        ' Note that we are not in edit mode anymore
        If Me.m_Editing Then
            If Me.m_IsAddNew Then
                ' Cancelling the add new operation of this item - we need to tell the bound object to remove the object instead of
                ' restoring its original values (as those don't exist)
                RaiseEvent CancelAddNew(Me, True)
            Else
                ' Restore all properties
                Dim iterator As IDictionaryEnumerator = Me.m_OriginalData.GetEnumerator()
                ' Hashtable order is not defined, so properties are restored in no fixed order.
                ' None of the setters here depends on another.
                While iterator.MoveNext()
                    Dim pair As DictionaryEntry = CType(iterator.Current, DictionaryEntry)
                    ' Key value contains our saved property descriptor
                    ' Use it to set the original value of the same property in this object
                    CType(pair.Key, System.ComponentModel.PropertyDescriptor).SetValue(Me, pair.Value)
                End While
                Me.m_OriginalData = Nothing
                Me.m_Editing = False
            End If
        End If
    End Sub
#End Region

End Class

Public Class TestCultureInfo
#Region "Culture Format Versioning"
    Public Shared Sub WrongDateFormatErrorMsg(ByVal FieldName As String, ByVal WrongDateFormat As String,
         ByVal ObjectTitle As String)
        Dim BriefObjectName As String
        ' A missing or empty title drops the " for ..." part of the message.
        If ObjectTitle Is Nothing OrElse ObjectTitle.Length = 0 Then
            BriefObjectName = ""
        Else
            BriefObjectName = " for " + ObjectTitle
        End If
        ' This reads the current thread culture, so the hint shows that culture's pattern.
        Dim shortPattern As String = TestCultureInfo.GetShortDatePattern()
        ModuleSubRoutines.ShowMsgBox(FieldName + " date of " + WrongDateFormat + BriefObjectName +
            " is an invalid format." + vbCrLf + "Please correct using the " +
            shortPattern + " format.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
    End Sub


    Public Shared Function GetShortDatePattern() As String
        Return System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern
    End Function

#End Region


#Region "Culture Format"
    Public Shared Function TestCulture() As String
        Dim nType As String = ExceptionManager.GetOSVersion()

        Dim TestMessage As String = ""

        Dim curci As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim LanguageTest As String = System.Threading.Thread.CurrentThread.CurrentCulture.ThreeLetterISOLanguageName.ToString

        Dim CheckedChar As String = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim CheckedChar2 As String = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.PercentGroupSeparator
        Dim nNumberGroupSizes() As Integer = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSizes

        ' Requires "." as the decimal separator, "," as the percent group separator, and groups of
        ' exactly three digits. A culture that groups 3 then 2 digits fails on the group-size
        ' length.
        If CheckedChar <> "." OrElse CheckedChar2 <> "," OrElse nNumberGroupSizes.Length <> 1 OrElse nNumberGroupSizes(0) <> 3 Then
            TestMessage += "Your computer's regional setting is not compatible with the number formats used in"
            ' Line breaks depend on the OS name from GetOSVersion. There is no break after this
            ' part on "Win 10", and none after the later parts on "Vista".
            If nType <> "Win 10" Then TestMessage += (CType(vbCrLf, String))
            TestMessage += " Forecaster. For example, the program's internal reference numbers such as 123,456,789.00"
            If nType <> "Vista" Then TestMessage += (CType(vbCrLf, String))
            TestMessage += " are incorrectly interpreted under the current regional settings of your system."
            TestMessage += vbCrLf
            TestMessage += vbCrLf
            TestMessage += "To use the Forecaster program, you can TEMPORARILY change your computer's Regional Options."
            TestMessage += vbCrLf
            TestMessage += vbCrLf
            TestMessage += "Use the ""Regional Options"" in the Control Panel to change the regional setting."
            If nType <> "Vista" Then TestMessage += (CType(vbCrLf, String))
            TestMessage += " Click the list of formats and select ""English (United States)"" as the current format."
        End If
        ' An empty string means every check passed.
        Return TestMessage
    End Function
#End Region

End Class

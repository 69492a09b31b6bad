''' <summary>
''' Saves and restores a form's position, size and window state, and the checked state of check
''' boxes and radio buttons, through the GetSetting and SaveSetting store. Each key uses the
''' executing assembly's file name with extension as the application name and the control's Name as
''' the section. The form routines can append "." plus an instance name. The From routines read back
''' what the To routines wrote, using the control's current value as the default when a key is
''' missing.
''' </summary>
Module ModuleRegSettings

    ''' <summary>
    ''' Value names inside each form's section, shared by the load and save routines for forms.
    ''' </summary>
    Private Xpos As String = "Left"
    Private Ypos As String = "Top"
    Private myHeight As String = "Height"
    Private myWidth As String = "Width"
    Private myState As String = "State"


    Sub DimensionsFromRegistry(ByRef This As Form, Optional ByVal SizeOnly As Boolean = False, Optional ByVal LocationOnly As Boolean = False, Optional ByVal IgnoreState As Boolean = False, Optional ByVal HideWindow As Boolean = False, Optional ByVal Instance As String = "")

        ' The settings key uses the executable's file name with its extension, for example
        ' App.exe (App.exe.Instance for a named instance), and the form's Name as the section.
        Dim anApp As String = FileStuff.FileTitle(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Dim aForm As String = This.Name
        If Instance <> "" Then anApp = anApp & "." & Instance

        With This
            If SizeOnly = False Then
                ' A missing key yields the current X or Y, so the form stays where it is; the
                ' stored string is converted to Integer.
                Dim theX As Integer = GetSetting(anApp, aForm, Xpos, .Location.X)
                Dim theY As Integer = GetSetting(anApp, aForm, Ypos, .Location.Y)
                ' MDI children are clamped to non-negative coordinates inside their parent.
                If .IsMdiChild Then
                    If theX < 0 Then theX = 0
                    If theY < 0 Then theY = 0
                End If
                .Location = New Point(theX, theY)
                .StartPosition = FormStartPosition.Manual
            Else
                .StartPosition = FormStartPosition.CenterParent
            End If

            If LocationOnly = False Then
                ' Saved size is applied only to resizable forms or MDI containers, so fixed-border
                ' forms keep their designed size.
                If .IsMdiContainer Or .FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable Or .FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
                    .Height = GetSetting(anApp, aForm, myHeight, .Height)
                    .Width = GetSetting(anApp, aForm, myWidth, .Width)
                End If
            End If

            If HideWindow = True Then .Hide()

            If IgnoreState = False Then
                Dim theState As Integer = GetSetting(anApp, aForm, myState, .WindowState)
                If .IsMdiContainer Or .IsMdiChild Then
                    .WindowState = theState
                Else
                    ' For ordinary forms a saved state is applied only if it differs and the form
                    ' has the matching box; for example, a saved Minimized is ignored when
                    ' MinimizeBox is False.
                    If .WindowState <> theState And (theState <> FormWindowState.Minimized Or .MinimizeBox) And ((theState <> FormWindowState.Maximized) Or .MaximizeBox) Then .WindowState = theState
                End If
            End If

        End With

    End Sub


    Sub DimensionsToRegistry(ByRef This As Form, Optional ByVal Instance As String = "")

        Dim anApp As String = FileStuff.FileTitle(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Dim aForm As String = This.Name

        With This
            If Instance <> "" Then anApp = anApp & "." & Instance
            SaveSetting(anApp, aForm, myState, .WindowState)
            ' Bounds are saved only in Normal state, so a maximized or minimized form keeps its
            ' last normal bounds for the next load.
            If .WindowState = FormWindowState.Normal Then
                SaveSetting(anApp, aForm, Xpos, .Location.X)
                SaveSetting(anApp, aForm, Ypos, .Location.Y)
                SaveSetting(anApp, aForm, myHeight, .Height)
                SaveSetting(anApp, aForm, myWidth, .Width)
            End If
        End With

    End Sub


    Sub SettingFromRegistry(ByRef this As CheckBox)
        Dim anApp As String = FileStuff.FileTitle(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Dim aForm As String = this.Name
        ' No instance suffix is used here, so controls with the same Name share one stored value;
        ' a missing key gives False.
        this.Checked = GetSetting(anApp, aForm, "checked", False)
    End Sub


    Sub SettingFromRegistry(ByRef this As RadioButton)
        Dim anApp As String = FileStuff.FileTitle(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Dim aForm As String = this.Name
        this.Checked = GetSetting(anApp, aForm, "checked", False)
    End Sub


    Sub SettingToRegistry(ByRef this As CheckBox)
        Dim anApp As String = FileStuff.FileTitle(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Dim aForm As String = this.Name
        SaveSetting(anApp, aForm, "checked", this.Checked)
    End Sub


    Sub SettingToRegistry(ByRef this As RadioButton)
        Dim anApp As String = FileStuff.FileTitle(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Dim aForm As String = this.Name
        SaveSetting(anApp, aForm, "checked", this.Checked)
    End Sub

End Module

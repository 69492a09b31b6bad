Option Strict On
Option Explicit On 

Imports Microsoft.Win32

Public Class PlanList
    ''' <summary>
    ''' m_FormPlanFiles is created and disposed within each PlanFileOptions call.
    ''' </summary>
    Private Shared m_FormPlanFiles As FormPlanFiles

    ''' <summary>
    ''' m_NumEntries is set by ReadUserPriviledgeFromRegistry. It also caps how many registry slots
    ''' LoadPlanList reads back.
    ''' </summary>
    Private Shared m_NumEntries As Integer ' number of files that the user can open using the File menu.
    ''' <summary>
    ''' m_FileNames is a 1-based Collection keyed by path, with the most recently added file at
    ''' position 1. ReadSavedFileNamesFromRegistry must create it before any other member touches
    ''' it.
    ''' </summary>
    Private Shared m_FileNames As Collection

    Private Shared m_DateTimeBeginPlans As Date

    ''' <summary>
    ''' EXPIRATIONDATE is assigned to Expires only when the registration code matches none of the
    ''' fixed codes below.
    ''' </summary>
    Private Shared EXPIRATIONDATE As DateTime = #12/30/2006#
    ''' <summary>
    ''' The four codes are compared by exact string match in ReadUserPriviledgeFromRegistry, and
    ''' SetPlanFileLimits assigns three of them.
    ''' </summary>
    Public Shared USERAFTERJULY2006 As String = "2512C0FB1A82C13EA9EAAE824833C43929F2E0A1921CCB7DE700CFACE24694C4"
    Public Shared GRANDFATHERUSER As String = "OTY3EWNQEHBW"
    Public Shared NORMALUSER As String = "1A82C13EA9EAAE82"
    Public Shared FREEUSER As String = "43929F2E0A1921CC"

    ''' <summary>
    ''' When m_UnlimitedFilesUserPriviledge is True, every limit check passes at once and
    ''' AddFileToPlanList stops tracking files.
    ''' </summary>
    Private Shared m_UnlimitedFilesUserPriviledge As Boolean = False

    Private Shared m_UserRegistrationCode As String = ""
    Private Shared m_UserRegistrationDate As String = ""

    Private Shared m_SerialId As String = ""
    ''' <summary>
    ''' ReadUserPriviledgeFromRegistry uses the literal "forecaster" rather than this field, so
    ''' renaming the application means changing both.
    ''' </summary>
    Private Shared m_ApplicationName As String = "forecaster"

#If USA_VERSION Then
    ''' <summary>
    ''' When IsUnrestrictedUser is True, ReadUserPriviledgeFromRegistry grants 900 entries before
    ''' any code is examined.
    ''' </summary>
    Public Shared IsUnrestrictedUser As Boolean = False
#Else
    Public Shared IsUnrestrictedUser As Boolean = False
#End If

    Public Shared Property UserRegistrationCode() As String
        Get
            UserRegistrationCode = m_UserRegistrationCode
        End Get
        Set(ByVal value As String)
            ' Setting the code stamps the current time, persists both values, then recomputes
            ' m_NumEntries and m_SerialId from the registry. That recomputation also reloads the
            ' date just stored.
            m_UserRegistrationCode = value

            m_UserRegistrationDate = Now.ToString()

            SaveSetting(m_ApplicationName, "PlanRegistration", "RegistrationCode", m_UserRegistrationCode)
            SaveSetting(m_ApplicationName, "PlanRegistration", "RegistrationDate", m_UserRegistrationDate)
            ReadUserPriviledgeFromRegistry()
        End Set
    End Property

    Public Shared ReadOnly Property UserRegistrationDate() As String
        Get
            ' An empty stored date is reported as Nothing rather than as an empty string.
            If m_UserRegistrationDate.Length > 0 Then
                UserRegistrationDate = m_UserRegistrationDate
            Else
                UserRegistrationDate = Nothing
            End If
        End Get
    End Property


    Public Shared ReadOnly Property SerialId() As String
        Get
            SerialId = m_SerialId
        End Get
    End Property

    Public Shared ReadOnly Property FileNumberLimit() As Integer
        Get
            FileNumberLimit = m_NumEntries
        End Get
    End Property

    Public Shared Property UnlimitedFilesUserPriviledge() As Boolean
        Get
            UnlimitedFilesUserPriviledge = m_UnlimitedFilesUserPriviledge
        End Get
        Set(ByVal value As Boolean)
            m_UnlimitedFilesUserPriviledge = value
            ' Turning the privilege on deletes the saved plan list and the DateTimeParameters
            ' section. Each section is checked first because DeleteSetting raises an error when a
            ' section is absent, and turning the privilege off restores nothing.
            If m_UnlimitedFilesUserPriviledge Then
                If GetSetting(m_ApplicationName, "PlanList", "FileName1", "").Length > 0 Then
                    DeleteSetting(m_ApplicationName, "PlanList")
                End If
                If GetSetting(m_ApplicationName, "DateTimeParameters", "DateTimeBegin", "").Length > 0 Then
                    DeleteSetting(m_ApplicationName, "DateTimeParameters")
                End If
            End If
        End Set

    End Property

    Public Shared Function ReadUserPriviledgeFromRegistry() As Boolean
        Try
            ' This local shadows the shared property, so the function never changes
            ' m_UnlimitedFilesUserPriviledge. Callers must assign the returned value themselves.
            Dim UnlimitedFilesUserPriviledge As Boolean = False
            m_UserRegistrationCode = GetSetting("forecaster", "PlanRegistration", "RegistrationCode", "")
            m_UserRegistrationDate = GetSetting("forecaster", "PlanRegistration", "RegistrationDate", "")

            If IsUnrestrictedUser Then
                m_SerialId = "UNLIMITED"
                m_NumEntries = 900
                UnlimitedFilesUserPriviledge = True
                ReadUserPriviledgeFromRegistry = UnlimitedFilesUserPriviledge
                Exit Function
            End If

            ' The fixed codes give fixed limits: empty or FREEUSER gets 10, NORMALUSER 20,
            ' GRANDFATHERUSER 30, and the remaining long code 10. None of them is unlimited.
            Select Case m_UserRegistrationCode
                Case ""
                    m_SerialId = "FREEWARE-10"
                    m_NumEntries = 10
                    UnlimitedFilesUserPriviledge = False
                    ReadUserPriviledgeFromRegistry = UnlimitedFilesUserPriviledge
                    Exit Function

                Case FREEUSER
                    m_SerialId = "FREEWARE-10"
                    m_NumEntries = 10
                    UnlimitedFilesUserPriviledge = False
                    ReadUserPriviledgeFromRegistry = UnlimitedFilesUserPriviledge
                    Exit Function

                Case NORMALUSER
                    m_SerialId = "FREEWARE-20"
                    m_NumEntries = 20
                    UnlimitedFilesUserPriviledge = False
                    ReadUserPriviledgeFromRegistry = UnlimitedFilesUserPriviledge
                    Exit Function

                Case GRANDFATHERUSER
                    m_SerialId = "FREEWARE-30"
                    m_NumEntries = 30
                    UnlimitedFilesUserPriviledge = False
                    ReadUserPriviledgeFromRegistry = UnlimitedFilesUserPriviledge
                    Exit Function

                Case USERAFTERJULY2006
                    m_SerialId = "FREEWARE-10"
                    m_NumEntries = 10
                    UnlimitedFilesUserPriviledge = False
                    ReadUserPriviledgeFromRegistry = UnlimitedFilesUserPriviledge
                    Exit Function

            End Select

            ' Any other code becomes the serial id, and its tier comes from the first three
            ' characters of the decoded text.
            m_SerialId = m_UserRegistrationCode
            Expires = EXPIRATIONDATE

            If m_UserRegistrationCode.Length > 0 Then
                ' The tier ladder maps 900 or more to unlimited with 900 entries. 850 gives 40,
                ' 700–799 gives 20, 600–699 gives 10, and anything lower gives 2. Decoded text
                ' shorter than three characters or not numeric throws here, and the Catch returns
                ' False.
                Dim intMessageType As Integer = CType(Security.DecodeString(m_UserRegistrationCode).Substring(0, 3), Integer)

                If intMessageType >= 900 Then
                    UnlimitedFilesUserPriviledge = True
                    m_NumEntries = 900
                ElseIf intMessageType >= 800 Then
                    UnlimitedFilesUserPriviledge = False
                    m_NumEntries = 40
                ElseIf intMessageType >= 700 Then
                    UnlimitedFilesUserPriviledge = False
                    m_NumEntries = 20
                ElseIf intMessageType >= 600 Then
                    UnlimitedFilesUserPriviledge = False
                    m_NumEntries = 10
                Else
                    UnlimitedFilesUserPriviledge = False
                    m_NumEntries = 2
                End If

            Else
                UnlimitedFilesUserPriviledge = False
                m_NumEntries = 10
                Exit Function
            End If

            ReadUserPriviledgeFromRegistry = UnlimitedFilesUserPriviledge
        Catch ex As Exception

            ' The handler returns False and leaves m_NumEntries and m_SerialId as they were before
            ' the failure.
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & _
                "You are allowed " & CStr(2) & " file saves.", _
                MsgBoxStyle.Critical, "Forecaster", System.Windows.Forms.MessageBoxButtons.OK)

            ReadUserPriviledgeFromRegistry = False
        End Try
    End Function

    ''' <summary>
    ''' When the list is full, the deletion dialog is shown and the check is repeated after each OK.
    ''' Cancel returns False at once. retrytimes runs 0 to 3, so up to four OK presses without
    ''' freeing room end in a ForecasterException.
    ''' </summary>
    Public Shared Function OkayForNew(ByVal ParentForm As System.Windows.Forms.Form) As Boolean
        Dim retrytimes As Integer = 0
        Dim strMsgPrimary As String

        Do
            If m_UnlimitedFilesUserPriviledge Then
                OkayForNew = True
                Exit Function
            End If

            If LimitCheck() Then
                OkayForNew = True
                Exit Function
            End If

            ' A limit of 2 is the lowest decoded tier, so this message points the user to
            ' registration.
            If m_NumEntries = 2 Then
                strMsgPrimary = "Your unregistered, free version of Forecaster"
                strMsgPrimary &= " has a limit of " & CStr(FileNumberLimit) & " saved plans (see Help/Registration...)."
            Else
                strMsgPrimary = "You are using the freeware version of Forecaster,"
                strMsgPrimary &= " and it has a limit of " & CStr(FileNumberLimit) & " saved plans."
            End If
            strMsgPrimary &= " You have reached your limit."

            If PlanFileOptions(strMsgPrimary & vbCrLf & vbCrLf & _
                "If you intend to save a new plan, you will have to delete an old file," & _
                " one that you previously saved. You may use the list below.", ParentForm) = False Then

                OkayForNew = False
                Exit Function
            End If
            retrytimes += 1
        Loop While retrytimes <= 3
        Throw New ForecasterException(strMsgPrimary)
    End Function

    Public Shared Function OkayToOpen(ByVal file_name As String, ByVal ParentForm As System.Windows.Forms.Form) As Boolean

        Dim retrytimes As Integer = 0
        Dim strMsgPrimary As String

        Do
            ' When the first entry of ParametersCollection is flagged ExampleFile, opening is
            ' allowed with no list check.
            If ParametersCollection.Item(1).ExampleFile Then
                OkayToOpen = True
                Exit Function
            End If

            If m_UnlimitedFilesUserPriviledge Then
                OkayToOpen = True
                Exit Function
            End If

            ' OpenCheck passes when the file is already listed or when the list still has room.
            If OpenCheck(file_name) Then
                OkayToOpen = True
                Exit Function
            End If

            strMsgPrimary = "You are using the freeware version of Forecaster,"
            strMsgPrimary &= " and you have reached your limit of " & CStr(m_NumEntries) & " saved plans."

            If PlanFileOptions(strMsgPrimary & vbCrLf & vbCrLf & _
                "If you intend to save this plan, you will have to delete an old file," & _
                " one that you previously saved, using the list below.", ParentForm) = False Then

                OkayToOpen = False
                Exit Function
            End If
            retrytimes += 1
        Loop While retrytimes <= 3
        Throw New ForecasterException(strMsgPrimary) 'deleted file is still in the list.
    End Function

    Public Shared Function OkayToSave(ByVal file_name As String, ByVal ParentForm As System.Windows.Forms.Form) As Boolean

        Dim retrytimes As Integer = 0
        Dim strMsgPrimary As String

        Do
            If m_UnlimitedFilesUserPriviledge Then
                OkayToSave = True
                Exit Function
            End If

            ' Saving over a file already in the list always passes, because it adds no entry.
            If SaveCheck(file_name) Then
                OkayToSave = True
                Exit Function
            End If
            strMsgPrimary = "You are using the freeware version of Forecaster,"
            strMsgPrimary &= " and you can only save " & CStr(m_NumEntries) & " plans. Your request to save the file:"
            strMsgPrimary &= vbCrLf & file_name
            strMsgPrimary &= vbCrLf & "can not be done, since you already have saved " & CStr(m_NumEntries) & " plans."

            If PlanFileOptions(strMsgPrimary & vbCrLf & vbCrLf & _
                "To allow this save to continue, delete an old file," & _
                " one that you previously saved, using the list below.", ParentForm) = False Then

                OkayToSave = False
                Exit Function
            End If
            retrytimes += 1
        Loop While retrytimes <= 3
        Throw New ForecasterException(strMsgPrimary)
    End Function

    Public Shared Function PlanFileOptions(ByVal Msg As String, ByVal ParentForm As System.Windows.Forms.Form) As Boolean
        ' A fresh dialog is built for every prompt and handed the shared m_FileNames collection.
        ' It is disposed and cleared before returning, and only DialogResult.OK yields True.
        m_FormPlanFiles = New FormPlanFiles()
        m_FormPlanFiles.Owner = ParentForm
        m_FormPlanFiles.PutCollection(m_FileNames)
        m_FormPlanFiles.WriteLabel(Msg)
        Dim result As System.Windows.Forms.DialogResult = m_FormPlanFiles.ShowDialog()
        m_FormPlanFiles.Dispose()
        m_FormPlanFiles = Nothing
        If result = Windows.Forms.DialogResult.OK Then
            PlanFileOptions = True
        Else
            PlanFileOptions = False
        End If
    End Function

    Private Shared Function OpenCheck(ByVal file_name As String) As Boolean

        OpenCheck = LimitCheck(file_name)

    End Function

    Private Shared Function SaveCheck(ByVal file_name As String) As Boolean
        SaveCheck = LimitCheck(file_name)

    End Function

    Public Shared Function FileNumber() As Integer

        ' FileNumber requires ReadSavedFileNamesFromRegistry to have created the collection first.
        FileNumber = m_FileNames.Count()

    End Function

    Public Shared Function AddFileToPlanList(ByVal file_name As String) As Boolean
        ' Example files and unlimited users leave the list untouched.
        If ParametersCollection.Item(1).ExampleFile Then
            Return True
        End If
        If m_UnlimitedFilesUserPriviledge Then
            Return True
        End If

        Dim idx As Integer
        ' Any existing entry is removed first, matched case-insensitively. Collection keys are
        ' also case-insensitive, so adding the same path again would raise a duplicate-key error.
        If m_FileNames.Count() > 0 Then
            idx = FileNameIndex(file_name)
            If idx > 0 Then
                m_FileNames.Remove(idx)
            End If
        End If

        ' Inserting before item 1 moves the file to the front: adding A to [B, A] gives [A, B].
        ' The whole list is then rewritten to the registry.
        If m_FileNames.Count() > 0 Then
            m_FileNames.Add(file_name, file_name, m_FileNames.Item(1))
        Else
            m_FileNames.Add(file_name, file_name)
        End If

        SavePlanList()

        Return True
    End Function

    Public Shared Function LimitCheck() As Boolean
        If m_UnlimitedFilesUserPriviledge Then
            LimitCheck = True
        Else
            ' The public overload passes an empty name, so only the entry count is tested.
            Return LimitCheck("")
        End If

    End Function

    Private Shared Function LimitCheck(ByVal file_name As String) As Boolean


        ' A name already in the list always passes, because opening or saving it again adds no
        ' entry.
        If file_name.Length > 0 AndAlso FileNameIndex(file_name) > 0 Then
            Return True
        End If

        ' A full list gets one prune attempt. For example, with a limit of 10 and 10 entries, one
        ' of them gone from disk, pruning leaves 9 and the check passes.
        If m_FileNames.Count() >= m_NumEntries Then
            ' the file might have been removed from the drive, but not from the list.
            PrunePlanList()
            If m_FileNames.Count() >= m_NumEntries Then
                Return False
            End If
        End If
        Return True
    End Function

    Private Shared Sub PrunePlanList()
        Dim file_count As Integer = m_FileNames.Count()

        ' Only the first entry whose file is gone is removed. Exiting right after Remove also
        ' keeps idx from running past the shrunken collection, and the registry is not rewritten
        ' here.
        For idx As Integer = 1 To file_count
            If System.IO.File.Exists(m_FileNames.Item(idx).ToString()) = False Then
                m_FileNames.Remove(idx)
                Exit Sub
            End If
        Next
    End Sub

    Public Shared Sub Remove(ByVal file_name As String)
        Dim idx As Integer
        ' Remove ignores unknown names and writes the registry only when an entry was actually
        ' removed.
        idx = FileNameIndex(file_name)
        If idx > 0 Then
            m_FileNames.Remove(idx)
            SavePlanList()
        End If
    End Sub

    Public Shared Sub SetPlanFileLimits()
        ' With no stored code, the tier is inferred from which plan-list slots are occupied. Slots
        ' 10 and 30 both filled give GRANDFATHERUSER, slot 10 alone gives NORMALUSER, and neither
        ' gives FREEUSER. Each assignment goes through the property, which persists the code and
        ' recomputes the limits.
        If UserRegistrationCode.Length = 0 Then
            If GetSetting(m_ApplicationName, "PlanList", "FileName10", "").Length > 0 Then
                If GetSetting(m_ApplicationName, "PlanList", "FileName30", "").Length > 0 Then
                    ' a grandfather user
                    UserRegistrationCode = GRANDFATHERUSER
                    Exit Sub
                Else
                    ' a normal user
                    UserRegistrationCode = NORMALUSER
                    Exit Sub
                End If
            Else
                ' a free user
                UserRegistrationCode = FREEUSER
                Exit Sub
            End If
        End If
    End Sub

    Public Shared Sub ReadSavedFileNamesFromRegistry()
        If m_FileNames Is Nothing Then
            m_FileNames = New Collection
        End If

        ' LoadPlanList reads only m_NumEntries slots. If privileges have not been read yet,
        ' m_NumEntries is 0, nothing loads, and SavePlanList then erases the stored list.
        LoadPlanList()
    End Sub

    Public Shared Sub EnablePlanList()
        Dim FileNames As Integer = m_FileNames.Count

        ' EnablePlanList drops the first entry whose file is missing. If every file exists, it
        ' removes entry 1, the most recently added one, and in both cases the change is made only
        ' in memory.
        If FileNames <> 0 Then
            For idx As Integer = 1 To m_FileNames.Count()
                If System.IO.File.Exists(m_FileNames.Item(idx).ToString()) = False Then
                    m_FileNames.Remove(idx)
                    Exit For
                End If
            Next

            If FileNames = m_FileNames.Count Then
                m_FileNames.Remove(1)
            End If
        End If
    End Sub

    Public Shared Sub ClearPlanList()
        ' The list is cleared both in memory and in the registry.
        m_FileNames.Clear()
        If GetSetting(m_ApplicationName, "PlanList", "FileName1", "").Length > 0 Then
            DeleteSetting(m_ApplicationName, "PlanList")
        End If
    End Sub

    Private Shared Sub LoadPlanList()
        m_FileNames.Clear()
        Dim file_name As String

        For idx As Integer = 1 To m_NumEntries
            file_name = GetSetting(m_ApplicationName, "PlanList", "FileName" & CStr(idx), "")
            ' Empty slots, files missing from disk and duplicate keys are skipped. Rewriting
            ' afterwards renumbers the slots contiguously: 1=A, 2=(missing), 3=B is saved as 1=A,
            ' 2=B.
            If file_name.Length > 0 AndAlso System.IO.File.Exists(file_name) AndAlso Not (m_FileNames.Contains(file_name)) Then
                m_FileNames.Add(file_name, file_name)
            End If
        Next

        SavePlanList()
    End Sub

    Private Shared Sub SavePlanList()

        ' The whole section is deleted before writing, so stale higher-numbered slots do not
        ' survive when the list shrinks. FileName1 serves only as the test that the section
        ' exists.
        If GetSetting(m_ApplicationName, "PlanList", "FileName1", "").Length > 0 Then
            DeleteSetting(m_ApplicationName, "PlanList")
        End If

        For idx As Integer = 1 To m_FileNames.Count()
            SaveSetting(m_ApplicationName, "PlanList", "FileName" & CStr(idx), m_FileNames.Item(idx).ToString())
        Next

    End Sub

    Private Shared Function FileNameIndex(ByVal file_name As String) As Integer
        ' FileNameIndex searches linearly and case-insensitively. It returns the 1-based position,
        ' or 0 when the name is absent.
        For index As Integer = 1 To m_FileNames.Count()
            If m_FileNames.Item(index).ToString().ToLower() = file_name.ToLower() Then
                Return index
            End If
        Next
        Return 0
    End Function

End Class

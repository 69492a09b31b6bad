' Builds a plain-text report of an exception and every inner exception, appends it to a log file,
' and then asks the user in a message box to send that file in. Publish builds the report in a
' StringBuilder. It starts with a header holding the version caption, the current date and time,
' and any command line. Then comes one numbered section per exception in the chain, with its type,
' its public property values and its stack trace. The finished text goes first to WriteToLog and
' then to SendEmailMessage, which both use the file named by ExceptionEventFileName. CurrentOSData
' and GetOSVersion separately describe the running operating system as text.
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic.FileIO
Imports System.Text
Imports System.IO
Imports System.Security.Permissions
Imports System.Reflection

Public Class ExceptionManager
    ''' <summary>
    ''' Accepts Nothing; the report then records that no exception was provided, but it is still
    ''' logged and the prompt still appears.
    ''' </summary>
    Public Shared Sub Publish(ByVal exception As Exception)
        Dim sSeparator As String = "*********************************************"
        Dim sbMessage As New StringBuilder()
        Dim exc As Exception
        Dim i As Integer = 1

        sbMessage.AppendFormat( _
            "{0}{0}Environment Information{0}{1}", _
            Environment.NewLine, sSeparator)
        sbMessage.AppendFormat( _
            "{0}{1}", Environment.NewLine, _
            "Forecaster - Version " & Globals.FullVersionCaption & " A, " & Now.ToShortDateString & " " & Now.ToLongTimeString)
        ' The command line entry appears only when CommandString is non-empty.
        If CommandString.Length > 0 Then
            sbMessage.AppendFormat( _
            "{0}{1}", Environment.NewLine, "Command Line = " & CommandString)
        End If

        If exception Is Nothing Then
            sbMessage.AppendFormat( _
                "{0}{0}No Exception object has been provided..{0}", _
                Environment.NewLine)
        Else
            'Exception info.
            exc = exception
            ' Walks outward-in through InnerException until it is Nothing, with i numbering the
            ' sections, so an exception wrapping one inner exception produces sections 1) and 2).
            Do While Not exc Is Nothing
                sbMessage.AppendFormat( _
                    "{0}{0}{1}) Exception Information{0}{2}", _
                    Environment.NewLine, i.ToString, sSeparator)
                sbMessage.AppendFormat( _
                    "{0}Exception Type: {1}", Environment.NewLine, _
                    exc.GetType.FullName)
                ' Reflects over the public properties of the runtime type, so derived exception
                ' types also report their extra properties. InnerException and StackTrace are
                ' skipped here because the loop follows the chain itself and the trace gets its
                ' own section below.
                For Each propert As PropertyInfo In exc.GetType.GetProperties()
                    Dim col As System.Collections.Specialized.NameValueCollection
                    Dim cnt As Integer
                    If propert.Name <> "InnerException" And propert.Name <> "StackTrace" Then
                        ' A property whose value is Nothing prints as "Name: NULL"; this test
                        ' comes first, so the later branches only ever see non-null values.
                        If propert.GetValue(exc, Nothing) Is Nothing Then
                            sbMessage.AppendFormat("{0}{1}: NULL", _
                            Environment.NewLine, propert.Name)
                        ElseIf (propert.Name = "AdditionalInformation" And TypeOf exc Is ApplicationException) Then
                            If Not propert.GetValue(exc, Nothing) Is Nothing Then
                                col = propert.GetValue(exc, Nothing)
                                If col.Count > 0 Then
                                    sbMessage.AppendFormat("{0}AdditionalInformation:", Environment.NewLine)
                                    For cnt = 0 To col.Count - 1
                                        sbMessage.AppendFormat("{0}{1}: {2}", _
                                            Environment.NewLine, col.GetKey(cnt), col.Item(cnt))
                                    Next
                                End If
                            End If
                        Else
                            ' Every other property is written with its default string form through
                            ' AppendFormat.
                            sbMessage.AppendFormat( _
                            "{0}{1}: {2}", Environment.NewLine, _
                            propert.Name, propert.GetValue(exc, Nothing))
                        End If
                    End If
                Next
                If Not exc.StackTrace Is Nothing Then
                    sbMessage.AppendFormat( _
                        "{0}{0}StackTrace Information{0}{1}", _
                        Environment.NewLine, sSeparator)
                    sbMessage.AppendFormat( _
                        "{0}{1}", Environment.NewLine, _
                        exc.StackTrace)
                End If
                exc = exc.InnerException
                i += 1

            Loop
        End If

        ' Two trailing newlines keep this entry apart from the next one appended to the same log.
        sbMessage.Append(Environment.NewLine)
        sbMessage.Append(Environment.NewLine)

        Dim MessageBody As String = sbMessage.ToString

        'afterwards write this to the log.

        WriteToLog(MessageBody, ExceptionEventFileName)
        SendEmailMessage(MessageBody)
    End Sub
    ''' <summary>
    ''' FileMode.Append creates the file if it does not exist and writes at its end, so each call
    ''' adds one entry prefixed by the current date and time.
    ''' </summary>
    Private Shared Sub WriteToLog(ByVal entry As String, ByVal FileName As String)
        Dim fs As FileStream = Nothing
        Dim w As StreamWriter = Nothing

        Try
            fs = File.Open(FileName, FileMode.Append, FileAccess.Write)
            w = New StreamWriter(fs)
            ' The timestamp has no line break after it; the report itself starts with two
            ' newlines, so its header begins on a fresh line.
            w.Write(vbNewLine & vbNewLine & DateString & "  " & TimeString)
            w.Write(entry)
            w.Close()
            fs.Close()
        Catch ex As Exception
            If fs IsNot Nothing Then
                Try
                    fs.Close()
                Catch
                End Try
            End If
            'Using the error log file failed.
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & "1. WriteToLog.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Only shows a message box; the text includes the log file path so the user can find and
    ''' attach it.
    ''' </summary>
    Private Shared Sub SendEmailMessage(ByVal MsgBody As String)
        'Ask the user to e-mail the failure information.

        Dim Msg As String = ""

        Msg += "***Garsaria just failed because of an error (a bug!)***" & vbNewLine & vbNewLine
        Msg += "Please send us this important information so we can fix it" & vbNewLine & vbNewLine
        Msg += "Please send an e-mail message to:" & vbNewLine
        Msg += "support@garsaria.example" & vbNewLine & vbNewLine
        Msg += "Please attach this file that has the error information:" & vbNewLine
        Msg += ExceptionEventFileName & vbNewLine & vbNewLine
        Msg += "Thank you."
        MyMsgBox(Msg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
    End Sub

    ''' <summary>
    ''' Returns comma-separated parts: the OSVersion string, the platform name, the name from
    ''' GetOSVersion, and finally Major.Minor.Build.Revision.
    ''' </summary>
    Public Shared Function CurrentOSData() As String

        Dim ReturnText As String = ""
        ReturnText += System.Environment.OSVersion.ToString & ", "
        ReturnText += System.Environment.OSVersion.Platform.ToString & ", "
        ReturnText += GetOSVersion() & ", "
        ReturnText += System.Environment.OSVersion.Version.Major.ToString & "."
        ReturnText += System.Environment.OSVersion.Version.Minor.ToString & "."
        ReturnText += System.Environment.OSVersion.Version.Build.ToString & "."
        ReturnText += System.Environment.OSVersion.Version.Revision.ToString
        Return ReturnText
    End Function
    Public Shared Function GetOSVersion() As String

        'uses Environment.OSVersion.Platform and 
        'Environment.OSVersion.Version.Major/Minor which returns a simple string indicating the OS version.

        Dim osVer As String

        ' Maps platform and version numbers to a short name. For example, Win32NT with major 6 and
        ' minor 1 gives "Win 7", and any major of 10 or more gives "Win 10" whatever the minor.
        ' Every combination not listed yields "Unknown".
        Select Case System.Environment.OSVersion.Platform
            Case PlatformID.Win32S
                osVer = "Win 3.1"

            Case PlatformID.Win32Windows
                ' The Win32Windows family is told apart only by the minor number: 0, 10 or 90.
                Select Case System.Environment.OSVersion.Version.Minor
                    Case 0 : osVer = "Win95"
                    Case 10 : osVer = "Win98"
                    Case 90 : osVer = "WinME"
                    Case Else : osVer = "Unknown"
                End Select

            Case PlatformID.Win32NT
                Select Case System.Environment.OSVersion.Version.Major
                    Case 3 : osVer = "NT 3.51"
                    Case 4 : osVer = "NT 4.0"
                    Case 5
                        Select Case System.Environment.OSVersion.Version.Minor
                            Case 0 : osVer = "Win2000"
                            Case 1 : osVer = "WinXP"
                            Case 2 : osVer = "Win2003"
                            Case Else : osVer = "Unknown"
                        End Select
                    Case 6
                        Select Case System.Environment.OSVersion.Version.Minor
                            Case 0 : osVer = "Vista"
                            Case 1 : osVer = "Win 7"
                            Case 2 : osVer = "Win 8"
                            Case 3 : osVer = "Win 8.1"
                            Case Else : osVer = "Unknown"
                        End Select
                    Case Is >= 10 : osVer = "Win 10"
                    Case Else : osVer = "Unknown"
                End Select
            Case PlatformID.WinCE : osVer = "Win CE"

            Case Else : osVer = "Unknown"
        End Select

        Return osVer

    End Function
End Class

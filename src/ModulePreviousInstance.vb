Option Strict Off
Option Explicit On 

Imports System
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Reflection

Module ModulePreviousInstance

    <DllImport("user32", CharSet:=CharSet.Auto, SetLastError:=True, _
        EntryPoint:="IsIconic")> _
    Private Function IsIconic(ByVal hWnd As IntPtr) As IntPtr
    End Function

    <DllImport("user32", CharSet:=CharSet.Auto, SetLastError:=True, _
        EntryPoint:="SetForegroundWindow")> _
    Private Function SetForegroundWindow(ByVal hwnd As IntPtr) As Long
    End Function

    <DllImport("user32", CharSet:=CharSet.Auto, SetLastError:=True, _
        EntryPoint:="ShowWindow")> _
    Private Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As IntPtr
    End Function

    Private SW_RESTORE As Integer = 9

    ' This function counts all previous instances of processes.
    ' Returns the number of previous instances of this program running on the user's computer.
    ' Should be only called once, before the Main Form is shown
    ' Or Else may return the wrong number of previous instances.
    Public Function PrevInstanceCount() As Integer
        Dim currentProcess As Process()
        Dim usrCurrentProcess As Integer
        Try
            currentProcess = Process.GetProcessesByName(System.Reflection.Assembly.GetExecutingAssembly().GetName().Name)
            If currentProcess.Length > 1 Then
                ' for from the end of the list to the beginning in orde
                For usrCurrentProcess = currentProcess.Length - 1 To 0 Step -1
                    ShowPreviousInstance(currentProcess(usrCurrentProcess).MainWindowHandle)
                Next
                Return currentProcess.Length - 1
            Else
                Return 0
            End If
        Catch ex As Exception
            PrevInstanceCount = 0
            Exit Function
        Finally
            currentProcess = Nothing
        End Try
    End Function

    Public Function ShowPreviousInstance(ByVal handle As IntPtr) As Boolean

        If handle.ToInt32() <> IntPtr.Zero.ToInt32 Then
            Try
                ' If the window is a minimized, restore it.
                If IsIconic(handle).ToInt32() Then
                    ShowWindow(handle, SW_RESTORE)
                End If
                System.Windows.Forms.Application.DoEvents()
                Return True
            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If

    End Function


End Module

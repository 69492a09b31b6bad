''' <summary>
''' Message boxes that stay silent while calculations run, plus CBT hook procedures that move a
''' message box as it is activated.
''' </summary>
Module ModuleMsgBox

    ''' <summary>
    ''' The field order matches the Win32 RECT layout, because GetWindowRect fills this structure by
    ''' reference. GetWindowRect gives screen coordinates.
    ''' </summary>
    Public Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure


    '    ————— Parameters –—–———
    '    idHook
    '    [in] Specifies the type of hook procedure to be installed. 
    '    This parameter can be one of the following values.
    '    WH_CALLWNDPROC –—–—————–—————————–——————–—––—
    '    Installs a hook procedure that monitors messages before the 
    '    system sends them to the destination window procedure. 
    '    For more information, see the CallWndProc hook procedure.
    '    WH_CALLWNDPROCRET —————————–——————–—–——–——–
    '    Installs a hook procedure that monitors messages after they have 
    '    been processed by the destination window procedure. 
    '    For more information, see the CallWndRetProc hook procedure.
    '    WH_CBT ——————————–—————–—
    '    Installs a hook procedure that receives notifications useful to a CBT application. 
    '    For more information, see the CBTProc hook procedure.
    '     WH_DEBUG —————————–———–—————————
    '    Installs a hook procedure useful for debugging other hook procedures. 
    '    For more information, see the DebugProc hook procedure.
    '    WH_FOREGROUNDIDLE –——–————————-—————————
    '    Installs a hook procedure that will be called when the application's 
    '    foreground thread is about to become idle. This hook is useful for 
    '    performing low priority tasks during idle time. For more information, 
    '    see the ForegroundIdleProc hook procedure.
    '    WH_GETMESSAGE —————————————------——————
    '    Installs a hook procedure that monitors messages posted to a message queue. 
    '    For more information, see the GetMsgProc hook procedure.
    '    WH_JOURNALPLAYBACK ——–————————-—————————–
    '    Installs a hook procedure that posts messages previously recorded
    '     by a WH_JOURNALRECORD hook procedure. For more information, see 
    '     the JournalPlaybackProc hook procedure.
    '    WH_JOURNALRECORD ————————–———
    '     Installs a hook procedure that records input messages posted to 
    '     the system message queue. 
    '     This hook is useful for recording macros. 
    '     For more information, see the JournalRecordProc hook procedure.
    '    WH_KEYBOARD ——————--————––—
    '     Installs a hook procedure that monitors keystroke messages. 
    '     For more information, see the KeyboardProc hook procedure.
    '    WH_KEYBOARD_LL —————–—————
    '     Installs a hook procedure that monitors low-level keyboard input events. 
    '     For more information, see the LowLevelKeyboardProc hook procedure.
    '    WH_MOUSE ———–—————––—
    '     Installs a hook procedure that monitors mouse messages. 
    '     For more information, see the MouseProc hook procedure.
    '    WH_MOUSE_LL ——————————–————
    '     Installs a hook procedure that monitors low-level mouse input events. 
    '     For more information, see the LowLevelMouseProc hook procedure.
    '    WH_MSGFILTER —————-------————
    '     Installs a hook procedure that monitors messages generated as a 
    '     result of an input event in a dialog box, message box, menu, or 
    '     scroll bar. The hook procedure monitors these messages for all 
    '     applications in the same desktop as the calling thread. 
    '     For more information, see the MessageProc hook procedure.
    '    WH_SHELL –—————————————–
    '     Installs a hook procedure that receives notifications useful to 
    '     shell applications. For more information, see the ShellProc hook procedure.
    '    WH_SYSMSGFILTER ——–—–—————————————–———–
    '     Installs a hook procedure that monitors messages generated as a 
    '     result of an input event in a dialog box, message box, menu, 
    '     or scroll bar. The hook procedure monitors these messages for all applications.
    '     For more information, SysMsgProc hook procedure
    '    lpfn
    '    [in] Specifies a pointer to the hook procedure. If the dwThreadId
    '     parameter is zero or specifies the identifier of a thread created 
    '     by a different process, the lpfn parameter must point to a hook 
    '     procedure in a dynamic-link library (DLL). Otherwise, lpfn can
    '      point to a hook procedure in the code associated with 
    '      the current process.
    '    hmod
    '    [in] Handle to the DLL containing the hook procedure pointed 
    '    to by the lpfn parameter. The hmod parameter must be set to
    '     NULL if the dwThreadId parameter specifies a thread created 
    '     by the current process and if the hook procedure is within 
    '     the code associated with the current process.
    '    dwThreadId
    '    [in] Specifies the identifier of the thread with which the 
    '    hook procedure is to be associated. If this parameter is zero, 
    '    the hook procedure is associated with all existing threads.
    '    ————————————————–———————————-
    '    RETURN VALUE
    '    If the function succeeds, the return value is the handle of 
    '    the hook procedure.

    '    If the function fails, the return value is NULL. To get extended 
    '    error information, call GetLastError.

    Public Const SWP_NOSIZE As Short = 1
    ''' <summary>
    ''' SWP_NOSIZE makes SetWindowPos ignore cx and cy, and SWP_NOZORDER makes it ignore
    ''' hWndInsertAfter, which is why the calls below pass zeros for them.
    ''' </summary>
    Public Const SWP_NOZORDER As Short = 4
    Public Const SWP_NOACTIVATE As Short = &H10S
    Public Const GWL_HINSTANCE As Short = (-6S)

    ''' <summary>
    ''' These two values share the number 5 but mean different things. WH_CBT selects the hook type,
    ''' while HCBT_ACTIVATE is the code the hook procedure receives when a window is about to be
    ''' activated.
    ''' </summary>
    Public Const WH_CBT As Short = 5
    Public Const HCBT_ACTIVATE As Short = 5

    ''' <summary>
    ''' Only one hook handle is stored. Each hook procedure unhooks the handle held here, so setting
    ''' a new hook overwrites the previous one.
    ''' </summary>
    Public hHook As Integer
    ' Held here so the hook procedure stays alive while native code may call it.
    Private hookProc As SubClassProcDelegate
    Public Declare Function GetCurrentThreadId Lib "kernel32" Alias "GetCurrentThreadId" () As Integer

    Public Declare Function SetWindowsHookEx Lib "user32" Alias "SetWindowsHookExA" (
            ByVal idHook As Integer,
            ByVal lpfn As SubClassProcDelegate,
            ByVal hmod As Integer,
            ByVal dwThreadId As Integer) As Integer

    Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (
            ByVal hwnd As Integer,
            ByVal nIndex As Integer) _
            As Integer

    Public Declare Function SetWindowPos Lib "user32" (
            ByVal hwnd As Integer,
            ByVal hWndInsertAfter As Integer,
            ByVal x As Integer,
            ByVal y As Integer,
            ByVal cx As Integer,
            ByVal cy As Integer,
            ByVal wFlags As Integer) _
            As Integer

    Public Declare Function GetWindowRect Lib "user32" (
            ByVal hwnd As Integer,
            ByRef lpRect As RECT) _
            As Integer

    Public Declare Function UnhookWindowsHookEx Lib "user32" Alias "UnhookWindowsHookEx" (ByVal hHook As Integer) As Integer

    Private Declare Function MoveWindow Lib "user32" (ByVal hwnd As Long, ByVal x As Long, ByVal y As Long, ByVal nWidth As Long, ByVal nHeight As Long, ByVal bRepaint As Long) As Long

    ''' <summary>
    ''' This matches the CBT hook procedure shape. For HCBT_ACTIVATE, wParam is the handle of the
    ''' window being activated.
    ''' </summary>
    Public Delegate Function SubClassProcDelegate(lmsg As Integer, wParam As Integer, lParam As Integer) As Integer

    'usage:  If MyMsgBox("Are you sure you want to add a line to the plan?", vbExclamation, "Warning", MessageBoxButtons.YesNo) = DialogResult.No Then Exit Sub

    Public Function MyMsgBox(ByVal Msg As String,
            Optional ByVal Style As MsgBoxStyle = MsgBoxStyle.Critical,
            Optional ByVal Caption As String = "Forecaster",
            Optional ByVal Buttons As MessageBoxButtons = MessageBoxButtons.OK _
            ) As MsgBoxResult
        ' When the box is suppressed, Ok is returned, so a caller that tests for No or Cancel
        ' carries on as if the user had accepted.
        Dim Result As MsgBoxResult = MsgBoxResult.Ok
        ' While calculations run, no box is shown, so a run never stops to wait for input.
        If Not RunningCalculations Then
            ' DialogResult and MsgBoxResult use the same numbers for Ok, Cancel, Abort, Retry,
            ' Ignore, Yes and No, so the result converts directly.
            Result = MessageBox.Show(Msg, Caption, Buttons, CType(CInt(Style) And &H70, MessageBoxIcon))
        End If
        Return Result
    End Function

    ''' <summary>
    ''' This shows one message box at the default place, one centred on FormMDI and one at the
    ''' screen corner. A hook is set just before each moved box, and the hook procedure removes
    ''' itself on the first activation.
    ''' </summary>
    Public Sub TestMsgBox()
        Dim myHwnd As Integer
        Dim myHInstance As Integer
        Dim myThreadId As Integer
        Dim Result As Integer

        ' Call MsgBox at default location
        myHwnd = GetWindowLong(FormMDI.Handle.ToInt32, GWL_HINSTANCE)
        ' The hook is tied to this thread, the one that creates the message boxes, so only windows
        ' activated here reach the hook procedure.
        myThreadId = GetCurrentThreadId()
        MsgBox("I'm at the default location (center of screen). ", MsgBoxStyle.RetryCancel, "This is my caption")

        ' Set the hook
        hookProc = AddressOf WinProc2
        hHook = SetWindowsHookEx(WH_CBT, hookProc, myHwnd, myThreadId)

        ' Call MsgBox at modified location (owner window's center) 
        MsgBox("I'm at the center of my owner window." & Environment.NewLine & "And this is my default color.", MsgBoxStyle.AbortRetryIgnore, "This is my caption")

        ' WinProc2 has already unhooked itself when the previous box was activated, so a new hook
        ' is needed for this box.
        hookProc = AddressOf WinProc1
        hHook = SetWindowsHookEx(WH_CBT, hookProc, myHwnd, myThreadId)
        Result = MsgBox("I'm at the top left hand corner of the screen." & Environment.NewLine & "And this messagebox demonstrates how it stretches vertically." & Environment.NewLine & "Line 3." & Environment.NewLine & "Line 4" & Environment.NewLine & "Line 5" & Environment.NewLine & "Line 6" & Environment.NewLine & "Line 7" & Environment.NewLine & "Line 8" & Environment.NewLine & "Line 9", MsgBoxStyle.YesNoCancel, "This is my caption")
    End Sub

    ''' <summary>
    ''' This moves the activating window to screen position (0,0) and keeps its size. It unhooks at
    ''' once so later windows on this thread are not moved. Returning 0 lets the activation go
    ''' ahead.
    ''' </summary>
    Public Function WinProc1(ByVal lMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        ' Call MsgBox at (0,0)  (at top left of screen, right on top of Forecaster's title bar and menu row)
        If lMsg = HCBT_ACTIVATE Then
            SetWindowPos(wParam, 0, 0, 0, 0, 0, SWP_NOSIZE Or SWP_NOZORDER Or SWP_NOACTIVATE)
            UnhookWindowsHookEx(hHook)
        End If
        Return 0
    End Function
    ''' <summary>
    ''' This centres the activating window on FormMDI, using screen rectangles for both windows.
    ''' </summary>
    Public Function WinProc2(ByVal lMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        ' Center MSgBox to its owner's window
        Dim frm As Form
        frm = FormMDI
        '  My Container Form
        Dim rectOwner As RECT
        Dim rectMsgBox As RECT
        If lMsg = HCBT_ACTIVATE Then
            ' Get coordinates of the window relative to its parent.
            GetWindowRect(frm.Handle.ToInt32, rectOwner)
            ' wParam here is the message box handle passed with HCBT_ACTIVATE.
            GetWindowRect(wParam, rectMsgBox)

            Dim x As Integer
            Dim y As Integer
            ' With an owner from Left 100 to Right 900 and a 300-wide box, x = 100 + 400 - 150 =
            ' 350. The / operator gives a Double, which is rounded to even when stored, so 349.5
            ' becomes 350.
            x = (rectOwner.Left + ((rectOwner.Right - rectOwner.Left) / 2)) - ((rectMsgBox.Right - rectMsgBox.Left) / 2)
            y = (rectOwner.Top + ((rectOwner.Bottom - rectOwner.Top) / 2)) - ((rectMsgBox.Bottom - rectMsgBox.Top) / 2)

            ' Set window position
            SetWindowPos(wParam, 0, x, y, 0, 0, SWP_NOSIZE Or SWP_NOZORDER Or SWP_NOACTIVATE)
            ' Unhooking here stops other windows activated later on this thread from being
            ' centred.
            UnhookWindowsHookEx(hHook)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' This applies the same centring as WinProc2.
    ''' </summary>
    Public Function WinProc3(ByVal lMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        ' Center MSgBox to its owner's window
        Dim frm As Form
        frm = FormMDI
        '  My Container Form
        Dim rectOwner As RECT
        Dim rectMsgBox As RECT
        If lMsg = HCBT_ACTIVATE Then
            ' Get coordinates of the window relative to its parent.
            GetWindowRect(frm.Handle.ToInt32, rectOwner)
            GetWindowRect(wParam, rectMsgBox)

            Dim x As Integer
            Dim y As Integer
            x = (rectOwner.Left + ((rectOwner.Right - rectOwner.Left) / 2)) - ((rectMsgBox.Right - rectMsgBox.Left) / 2)
            y = (rectOwner.Top + ((rectOwner.Bottom - rectOwner.Top) / 2)) - ((rectMsgBox.Bottom - rectMsgBox.Top) / 2)

            ' Set window position
            SetWindowPos(wParam, 0, x, y, 0, 0, SWP_NOSIZE Or SWP_NOZORDER Or SWP_NOACTIVATE)
            UnhookWindowsHookEx(hHook)
        End If
        Return 0
    End Function

End Module

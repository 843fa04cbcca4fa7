Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Runtime.InteropServices

''' <summary>
''' The add-in itself: Outlook creates it with its Application and raises Startup and Shutdown.
''' </summary>
Public Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddIn

    ''' <summary>
    ''' Set only by the constructor; Startup reads the active explorer from it.
    ''' </summary>
    Public ReadOnly Application As Outlook.Application
    ''' <summary>
    ''' Read from the settings at Startup and handed to MainControl as it is built.
    ''' </summary>
    Public base As String
    ''' <summary>
    ''' Created in Startup; the selection handler and the keyboard hook both call it, so neither may
    ''' run before Startup.
    ''' </summary>
    Private main As MainControl
    ''' <summary>
    ''' Declared WithEvents, so assigning it in Startup is what connects explorer_SelectionChange.
    ''' </summary>
    Private WithEvents explorer As Outlook.Explorer

    Public Sub New(ByVal theApplication As Outlook.Application)
        Me.Application = theApplication
    End Sub

    ''' <summary>
    ''' The setting is read before MainControl is built because the control takes it. Off Windows no
    ''' hook is installed and hookId stays Zero, which Shutdown relies on.
    ''' </summary>
    Private Sub ThisAddIn_Startup(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Startup
        base = MySettings.Default.base
        main = New MainControl(Me, base)
        Me.CustomTaskPanes.Add(main, "Noted").Visible = True
        explorer = Application.ActiveExplorer()
        ' Windows hooks exist only on Windows.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
            hookProc = AddressOf KeyboardProc
            ' A thread id of 0 makes the low-level hook receive keys from the whole desktop, not
            ' just Outlook's thread.
            hookId = SetWindowsHookEx(WH_KEYBOARD_LL, hookProc, Marshal.GetHINSTANCE(GetType(ThisAddIn).Module), 0)
        End If
    End Sub

    ''' <summary>
    ''' Outlook numbers selected items from 1, so selection(1) is the first one; an empty selection
    ''' passes Nothing so the control can clear its view.
    ''' </summary>
    Private Sub explorer_SelectionChange() Handles explorer.SelectionChange
        Dim selection = explorer.Selection
        If selection.Count > 0 Then
            main.selectObject(selection(1))
        Else
            main.selectObject(Nothing)
        End If
    End Sub

    Private Sub ThisAddIn_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
        ' Unhooks only when Startup installed a hook, so Shutdown is harmless off Windows.
        If hookId <> IntPtr.Zero Then UnhookWindowsHookEx(hookId)
    End Sub

    Private Const WH_KEYBOARD_LL As Integer = 13
    Private Const WM_KEYDOWN As Integer = &H100
    Private Const VK_SHIFT As Integer = &H10
    Private Const LLKHF_INJECTED As Integer = &H10

    Private Delegate Function LowLevelKeyboardProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByRef lParam As KBDLLHOOKSTRUCT) As IntPtr
    ' Kept in a field so that the collector leaves the delegate that Windows calls.
    Private hookProc As LowLevelKeyboardProc
    Private hookId As IntPtr = IntPtr.Zero

    Private Declare Auto Function SetWindowsHookEx Lib "user32" (ByVal idHook As Integer, ByVal lpfn As LowLevelKeyboardProc, ByVal hMod As IntPtr, ByVal dwThreadId As Integer) As IntPtr
    Private Declare Auto Function CallNextHookEx Lib "user32" (ByVal hhk As IntPtr, ByVal nCode As Integer, ByVal wParam As IntPtr, ByRef lParam As KBDLLHOOKSTRUCT) As IntPtr
    Private Declare Auto Function UnhookWindowsHookEx Lib "user32" (ByVal hhk As IntPtr) As Boolean
    Private Declare Auto Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Short

    ''' <summary>
    ''' Windows requires a negative nCode to be passed on untouched. Returning a nonzero value
    ''' swallows the key, and any other key goes on to the next hook.
    ''' </summary>
    Private Function KeyboardProc(ByVal nCode As Integer, ByVal wParam As IntPtr, ByRef lParam As KBDLLHOOKSTRUCT) As IntPtr
        ' Keys that SendKeys sends on come back injected, and pass by.
        If nCode >= 0 AndAlso wParam.ToInt32() = WM_KEYDOWN AndAlso (lParam.flags And LLKHF_INJECTED) = 0 Then
            ' GetKeyState sets the high bit while the key is down, so a negative Short means Shift
            ' is held.
            If main.CaptureSpecialKey(lParam, GetKeyState(VK_SHIFT) < 0) Then Return New IntPtr(1)
        End If
        Return CallNextHookEx(hookId, nCode, wParam, lParam)
    End Function

End Class

''' <summary>
''' What a low-level keyboard hook receives for each key, laid out as Windows defines it.
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Public Structure KBDLLHOOKSTRUCT
    ''' <summary>
    ''' Sequential layout means this field order must match the Windows structure; vkCode is the
    ''' virtual-key code the control tests, such as 8 or 65 in the tests.
    ''' </summary>
    Public vkCode As Integer
    Public scanCode As Integer
    Public flags As Integer
    Public time As Integer
    Public dwExtraInfo As IntPtr
End Structure

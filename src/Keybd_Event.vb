' Wraps the coredll keybd_event call. FakeKey injects a silent press and then a release of one
' fixed key, which CAlroVikV2 uses during long copies to register input activity.
Imports System.Runtime.InteropServices

Public Class Keybd_Event
    Public Const VK_PRIOR As Byte = &H21
    Public Const VK_NEXT As Byte = &H22
    Private Const KEYEVENTF_SILENT As Long = &H4
    Private Const KEYEVENTF_KEYUP As Long = &H2
    Private Const UPorSILENT As Long = KEYEVENTF_KEYUP Or KEYEVENTF_SILENT

    <DllImport("coredll.dll", EntryPoint:="keybd_event")> _
    Private Shared Function keybd_event(ByVal virtualKeyCode As Byte, ByVal scanCode As Byte, ByVal flags As Integer, ByVal extraInfo As IntPtr) As IntPtr
    End Function


    Public Sub FakeKey()
        keybd_event(&H51, 0, KEYEVENTF_SILENT, 0)
        keybd_event(&H51, 0, UPorSILENT, 0)
    End Sub
End Class

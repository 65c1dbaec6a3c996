' Exposes the user32 LockWindowUpdate function to managed code.
Imports System.Runtime.InteropServices

Friend Class NativeMethods
    <DllImport("user32.dll", EntryPoint:="LockWindowUpdate")>
    Public Shared Function LockWindowUpdate(hWndLock As IntPtr) As Boolean
    End Function
End Class

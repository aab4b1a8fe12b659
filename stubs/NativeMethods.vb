' Stands in for the maker's native helper DLL (process and window helpers).
Public Class NativeMethods

    ' Ends the processes of that image name ("x.exe" or "x").
    Public Shared Sub VALVITIXUtilKillProcess(processName As String)
        Dim name = If(processName.EndsWith(".exe", StringComparison.OrdinalIgnoreCase), processName.Substring(0, processName.Length - 4), processName)
        For Each p In Diagnostics.Process.GetProcessesByName(name)
            Try
                p.Kill()
            Catch
            End Try
        Next
    End Sub

    ' Does nothing: the stand-in Excel has no window to send Esc to.
    Public Shared Sub ECISKUtilSendEsc(hwnd As Integer)
    End Sub
End Class

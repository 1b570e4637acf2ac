' Ends a process given by PID or unique process name, asking its main window to close, killing it
' only if that request fails, and reporting whether it exited.
Imports System
Imports System.Diagnostics

Module KillClientByPID

    Sub Main(ByVal args() As String)
        If args.Length <> 1 Then
            Console.WriteLine("SYNTAX: KillProc pid | procname")
            End
        End If
        Dim arg As String = args(0)
        Dim p As Process
        Try
            ' A non-numeric argument or unknown ID throws here, leaving p Nothing so the argument
            ' is tried as a name.
            p = Process.GetProcessById(CInt(arg))
        Catch exp As Exception
        End Try
        If (p Is Nothing) Then
            Dim ps() As Process = Process.GetProcessesByName(arg)
            If (ps.Length = 1) Then
                p = ps(0)
            ElseIf ps.Length > 1 Then
                Console.WriteLine("Process name is ambiguous. Unable to proceed.")
                End
            ElseIf ps.Length = 0 Then
                Console.WriteLine("Process not found. Unable to proceed")
                End
            End If
        End If
        Dim name As String = p.ProcessName
        If Not p.CloseMainWindow() Then
            p.Kill()
        End If
        ' Waits one second, so a process that accepted the close request but keeps running is
        ' reported as not killed.
        If p.WaitForExit(1000) Then
            Console.WriteLine("Process {0} has been killed", name)
        Else
            Console.WriteLine("Unable to kill process {0}", name)
        End If
    End Sub

End Module

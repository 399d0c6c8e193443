''' <summary>
''' Starts the stand-in unit, stubs/vg02unit.py, of the given kind ("modbus" or "legacy") on a
''' pseudo-terminal linked at a new path, and stops it when disposed.
''' </summary>
Friend Class StandInUnit
    Implements IDisposable

    Public ReadOnly m_PortName As String = IO.Path.Combine(IO.Path.GetTempPath(), "vg02-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_Process As Process

    Public Sub New(ByVal szKind As String)
        Dim szDir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.File.Exists(IO.Path.Combine(szDir, "stubs", "vg02unit.py"))
            szDir = IO.Path.GetDirectoryName(szDir.TrimEnd("/"c))
        Loop
        Dim info As New ProcessStartInfo("python3", """" & IO.Path.Combine(szDir, "stubs", "vg02unit.py") & """ " & szKind & " " & m_PortName)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        m_Process = Process.Start(info)
        ' The path is printed once it links to the pty.
        m_Process.StandardOutput.ReadLine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Process.Kill()
        m_Process.WaitForExit()
        IO.File.Delete(m_PortName)
    End Sub
End Class

' Stand-in for the Windows service control (System.ServiceProcess), whose Status Mono doesn't
' implement: the build compiles it in place of the real reference when not on Windows. It reads the
' register of stand-in services that stubs/cmd and stubs/hasp.bin keep: one folder ($HASP_SERVICES,
' else hasp-services in the temp folder) with NAME.cmd, the command that runs service NAME, and
' NAME.pid, its process id while it runs.
Imports System.IO

Namespace Global.System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        Running = 4
    End Enum

    Public Class ServiceController

        Private ReadOnly serviceName As String

        Public Sub New(name As String)
            serviceName = name
        End Sub

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                Dim register As String = Environment.GetEnvironmentVariable("HASP_SERVICES")
                If String.IsNullOrEmpty(register) Then register = Path.Combine(Path.GetTempPath(), "hasp-services")
                If Not File.Exists(Path.Combine(register, serviceName & ".cmd")) Then
                    Throw New InvalidOperationException("Service " & serviceName & " was not found on computer '.'.")
                End If
                Dim pidFile As String = Path.Combine(register, serviceName & ".pid")
                ' A process that has ended but was not reaped stays in /proc with the state Z.
                Dim stat As String = If(File.Exists(pidFile), "/proc/" & File.ReadAllText(pidFile).Trim() & "/stat", "")
                If File.Exists(stat) AndAlso Not File.ReadAllText(stat).Contains(") Z ") Then
                    Return ServiceControllerStatus.Running
                End If
                Return ServiceControllerStatus.Stopped
            End Get
        End Property
    End Class
End Namespace

' Stand-in, off Windows, for the Windows service manager as System.ServiceProcess.ServiceController
' reaches it: only the members that the configurator calls. The services are kept in a registry
' folder (TPVPC_SERVICIOS, default /tmp/tpvpc-servicios), where the sc.exe stand-ins write them,
' by the name with "_" for spaces (mono-service takes no spaces in its lock file's path):
' "<name>.exe" holds the path of the service exe, "<name>.lock" the pid of its running host.
' Start runs the exe under Debian's mono-service, Stop sends it TERM, Status says whether it lives:
' StartPending until mono-service, its OnStart done, catches TERM, then Running.
Imports System.IO

Public Enum ServiceControllerStatus
    Stopped = 1
    StartPending = 2
    StopPending = 3
    Running = 4
    ContinuePending = 5
    PausePending = 6
    Paused = 7
End Enum

Public Class ServiceController
    Inherits System.ComponentModel.Component
    Private ReadOnly _name As String

    Public Sub New(ByVal name As String)
        _name = name
    End Sub

    Private ReadOnly Property Registro As String
        Get
            Dim dir As String = Environment.GetEnvironmentVariable("TPVPC_SERVICIOS")
            Return Path.Combine(If(String.IsNullOrEmpty(dir), "/tmp/tpvpc-servicios", dir), _name.Replace(" ", "_"))
        End Get
    End Property

    Private Function Exe() As String
        If Not File.Exists(Registro & ".exe") Then
            Throw New InvalidOperationException("Service " & _name & " was not found on computer '.'.")
        End If
        Return File.ReadAllText(Registro & ".exe").Trim()
    End Function

    Private Function Pid() As Integer
        Dim lock As String = Registro & ".lock"
        If Not File.Exists(lock) Then Return 0
        Dim p As Integer
        If Integer.TryParse(File.ReadAllText(lock).Trim(), p) AndAlso Directory.Exists("/proc/" & p) Then Return p
        Return 0
    End Function

    Public ReadOnly Property Status As ServiceControllerStatus
        Get
            Exe()
            Dim p As Integer = Pid()
            If p = 0 Then Return ServiceControllerStatus.Stopped
            Try
                Dim sigCgt As String = File.ReadAllLines("/proc/" & p & "/status").First(Function(l) l.StartsWith("SigCgt:")).Substring(7).Trim()
                Return If((Convert.ToUInt64(sigCgt, 16) And &H4000UL) <> 0, ServiceControllerStatus.Running, ServiceControllerStatus.StartPending)
            Catch ex As IOException
                Return ServiceControllerStatus.Stopped
            End Try
        End Get
    End Property

    Public ReadOnly Property CanStop As Boolean
        Get
            Return Status = ServiceControllerStatus.Running
        End Get
    End Property

    Public Sub Start()
        Dim file As String = Exe()
        If Pid() <> 0 Then Throw New InvalidOperationException("An instance of the service is already running.")
        Dim psi As New ProcessStartInfo("mono-service", String.Format("-l:""{0}.lock"" -d:""{1}"" ""{2}""", Registro, Path.GetDirectoryName(file), Path.GetFileName(file)))
        psi.UseShellExecute = False
        Using p As Process = Process.Start(psi)
            p.WaitForExit()
        End Using
    End Sub

    Public Sub [Stop]()
        If Status <> ServiceControllerStatus.Running Then Throw New InvalidOperationException("The service cannot accept control messages at this time.")
        Process.Start("kill", "-TERM " & Pid()).WaitForExit()
    End Sub

    Public Sub WaitForStatus(ByVal desiredStatus As ServiceControllerStatus, ByVal timeout As TimeSpan)
        Dim limite As DateTime = DateTime.Now + timeout
        Do Until Status = desiredStatus
            If DateTime.Now > limite Then
                Throw New TimeoutException("Time out has expired and the operation has not been completed.")
            End If
            Threading.Thread.Sleep(250)
        Loop
    End Sub
End Class

Imports System.Configuration
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' An install root made for the tests: the service exe and its files copied from the test output,
''' and the configurator's own config (the test host's) pointing at it.
''' </summary>
Public Class Instalacion
    Public Shared ReadOnly OutDir As String = Path.GetDirectoryName(GetType(Instalacion).Assembly.Location)
    ''' <summary>
    ''' Root is a new folder for each test run, so runs never collide. Nothing removes it
    ''' afterwards.
    ''' </summary>
    Public Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "tpvpc-" & Guid.NewGuid().ToString("N"))
    Public Shared ReadOnly ServiceConfig As String = Path.Combine(Root, "WinSvcWebApiTpvPCRedsys.exe.config")
    Public Shared ReadOnly ServiceLog As String = Path.Combine(Root, "log", "WinSvcWebApiTpvPCRedsys.log")
    ''' <summary>
    ''' The test host's config file is what the configurator reads and writes as its own.
    ''' </summary>
    Public Shared ReadOnly OwnConfig As String = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
    ''' <summary>
    ''' The port is picked once, when the type is first used, and every test shares it.
    ''' </summary>
    Public Shared ReadOnly Port As Integer = FreePort()

    Shared Sub New()
        Directory.CreateDirectory(Root)
        For Each f As String In Directory.GetFiles(OutDir)
            ' The copies include the service exe and its .config. File.Copy does not overwrite,
            ' which is fine because Root is new.
            If f.EndsWith(".dll") OrElse f.EndsWith(".so") OrElse f.EndsWith(".bat") OrElse Path.GetFileName(f).StartsWith("WinSvcWebApiTpvPCRedsys.exe") Then
                File.Copy(f, Path.Combine(Root, Path.GetFileName(f)))
            End If
        Next
        Dim doc As New XmlDocument()
        doc.Load(OwnConfig)
        ' Any appSettings left over from an earlier run is replaced by an empty one, placed as the
        ' first child. The test host's own settings therefore start empty.
        Dim old As XmlNode = doc.SelectSingleNode("configuration/appSettings")
        If old IsNot Nothing Then old.ParentNode.RemoveChild(old)
        Dim appSettings As XmlElement = doc.CreateElement("appSettings")
        doc.DocumentElement.PrependChild(appSettings)
        doc.Save(OwnConfig)
        ' The install path keeps a trailing "/". The listen port and the connection-test
        ' destination are written into the service config.
        SetPM("LIBRERIA_ALERTA_RUTA_INSTALACION", Root & "/")
        configDefs.SaveLibPM("PuertoEscucha", Port.ToString())
        configDefs.SaveLibPM("DestinosTestCnx", "127.0.0.1")
        ' MONO_PATH lets the started service process find the copied assemblies. TPVPC_SERVICIOS
        ' tells the batches where the registration files go.
        Environment.SetEnvironmentVariable("MONO_PATH", OutDir)
        Environment.SetEnvironmentVariable("TPVPC_SERVICIOS", Servicios)
    End Sub

    Public Shared ReadOnly Property Servicios As String
        Get
            Return Path.Combine(Root, "servicios")
        End Get
    End Property

    ''' <summary>Runs a batch beside the service and waits for it, as the installer is run.</summary>
    Public Shared Sub Bat(name As String)
        Process.Start(Path.Combine(Root, name)).WaitForExit()
    End Sub

    ''' <summary>Uninstalls the service, if it is installed, and waits for its process to end.</summary>
    Public Shared Sub Desinstalar()
        Dim lock As String = Path.Combine(Servicios, "Http_TpvPC_Redsys.lock")
        ' The uninstaller runs only if a registration exists. The wait then ends once the lock
        ' file is gone or names a process that has already exited.
        If File.Exists(Path.Combine(Servicios, "Http_TpvPC_Redsys.exe")) Then Bat("sc_desinstalador.bat")
        WaitFor(Function() Not File.Exists(lock) OrElse Not Directory.Exists("/proc/" & File.ReadAllText(lock).Trim()))
    End Sub

    ''' <summary>
    ''' This makes up to 150 tries 100 ms apart, about 15 seconds, then throws TimeoutException. An
    ''' IOException, such as a file vanishing between the exists check and the read, counts as "not
    ''' yet".
    ''' </summary>
    Public Shared Sub WaitFor(condition As Func(Of Boolean))
        For i As Integer = 1 To 150
            Try
                If condition() Then Return
            Catch ex As IOException
            End Try
            Threading.Thread.Sleep(100)
        Next
        Throw New TimeoutException()
    End Sub

    Public Shared Sub SetPM(key As String, value As String)
        SistemaConfiguracion.SisConfigWebConfig.SetPM(key, value)
    End Sub

    ''' <summary>
    ''' Binding to port 0 lets the OS pick a free port, which is read and then released. Another
    ''' process may still take it before it is used.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim p As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return p
    End Function

    ''' <summary>The value of a setting of the service's config, read as the service reads it.</summary>
    Public Shared Function ServiceSetting(name As String) As String
        Dim map As New ExeConfigurationFileMap With {.ExeConfigFilename = ServiceConfig}
        Dim cfg = ConfigurationManager.OpenMappedExeConfiguration(map, ConfigurationUserLevel.None)
        Dim section = CType(cfg.GetSection("applicationSettings/WinSvcWebApiTpvPCRedsys.Properties.Settings"), ClientSettingsSection)
        Return section.Settings.Get(name).Value.ValueXml.InnerText
    End Function

    Public Shared Function CallPrivate(target As Object, method As String, ParamArray args() As Object) As Object
        ' Only instance non-public methods are searched. If the name is not found, GetMethod
        ' yields Nothing and Invoke fails.
        Return target.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, args)
    End Function
End Class

''' <summary>
''' The name ties ConfiguradorTests and HostTests to one collection. No shared fixture is declared.
''' </summary>
<CollectionDefinition("Configurador")>
Public Class ConfiguradorCollection
End Class

''' <summary>
''' Answers the modal dialogs that the code opens, as a person would, and keeps what they said.
''' A WinForms timer ticks inside the dialog's own modal loop.
''' </summary>
Public Class Dialogs
    Implements IDisposable
    ''' <summary>
    ''' Each entry is "title: text", in the order the dialogs were seen.
    ''' </summary>
    Public ReadOnly Seen As New List(Of String)
    Private ReadOnly _answers As Queue(Of DialogResult)
    ''' <summary>
    ''' A WinForms timer ticks on the UI thread, including inside the modal loop of a message box.
    ''' </summary>
    Private WithEvents _timer As New Timer With {.Interval = 50}

    Public Sub New(ParamArray answers() As DialogResult)
        _answers = New Queue(Of DialogResult)(answers)
        _timer.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs) Handles _timer.Tick
        ' A snapshot is taken because answering a box closes it and changes OpenForms. A message
        ' box gets the next queued answer, or OK once the queue is empty. An AboutBox is closed
        ' through its OK button without using an answer.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If f.GetType().Name = "MessageBoxForm" Then
                Dim text = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)
                Seen.Add(f.Text & ": " & CStr(text))
                f.DialogResult = If(_answers.Count > 0, _answers.Dequeue(), DialogResult.OK)
            ElseIf TypeOf f Is AboutBox Then
                Seen.Add(f.Text & ": " & DirectCast(f, AboutBox).lblInfo.Text)
                DirectCast(f, AboutBox).btnOK.PerformClick()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Joining the entries allows one substring check across every dialog.
    ''' </summary>
    Public ReadOnly Property All As String
        Get
            Return String.Join(vbLf, Seen)
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the timer stops it, so dialogs opened afterwards go unanswered.
        _timer.Dispose()
    End Sub
End Class

Imports System.Net

''' <summary>
''' Sharing the "Configurador" collection with HostTests keeps the two classes from running at the
''' same time. Both use the same install root, the same configs and the same service.
''' </summary>
<Collection("Configurador")>
Public Class ConfiguradorTests
    Implements IDisposable

    Private ReadOnly _main As MainMDI

    ''' <summary>
    ''' Tracing is turned off and any service left running is uninstalled before the main form is
    ''' built. DoEvents then pumps the pending messages so the tabs and their forms exist before a
    ''' test touches them.
    ''' </summary>
    Public Sub New()
        Instalacion.SetPM("TRAZAS_ACTIVAS", "0")
        Instalacion.Desinstalar()
        _main = New MainMDI()
        _main.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _main.Dispose()
    End Sub

    ''' <summary>The form on tab i, with that tab selected as a person would select it.</summary>
    Private Function Tab(Of T As Form)(i As Integer) As T
        _main.TabControlOperaciones.SelectedIndex = i
        ' The tab page's first control is the hosted form. DirectCast throws if that form is not
        ' of type T.
        Return DirectCast(_main.TabControlOperaciones.TabPages(i).Controls(0), T)
    End Function

    Private ReadOnly Property CfgLib As frmCfgLib
        Get
            Return Tab(Of frmCfgLib)(0)
        End Get
    End Property

    Private ReadOnly Property Proxy As frmCfgProxy
        Get
            Return Tab(Of frmCfgProxy)(1)
        End Get
    End Property

    <Fact>
    Public Sub StartShowsTheTabsTheServiceValuesAndWritesOwnDefaults()
        Assert.Equal({"Parámetros", "Usuario/Conexiones"}, _main.TabControlOperaciones.TabPages.Cast(Of TabPage)().Select(Function(p) p.Text).ToArray())
        Assert.Equal("YOUR_COD_COMERCIO", CfgLib.txtComercio.Text)
        Assert.Equal("6.1", CfgLib.txtVersion.Text)
        Assert.Equal("9", CfgLib.txtTerminal.Text)
        Assert.Equal("localhost", CfgLib.txtDirListen.Text)
        ' The port shown must be the free port that Instalacion wrote into the service config
        ' during setup.
        Assert.Equal(Instalacion.Port.ToString(), CfgLib.txtPortListen.Text)
        Assert.Equal("8", CfgLib.txtCom2Digits.Text)
        Assert.Contains("Librería Alerta Versión: ", CfgLib.txtV.Text)
        Assert.Equal(".\LocalSystem", Proxy.txtCredenSrvUser.Text)
        Dim own As New XmlDocument()
        own.Load(Instalacion.OwnConfig)
        ' Merely starting the configurator writes its own defaults into the test host's config,
        ' including the service config file name and an empty proxy IP key.
        Assert.Equal("WinSvcWebApiTpvPCRedsys.exe.config", own.SelectSingleNode("//appSettings/add[@key='LIBRERIA_ALERTA_NOMBRE_FICHERO_CONFIGURACION']").Attributes("value").Value)
        Assert.NotNull(own.SelectSingleNode("//appSettings/add[@key='PROXY_MANUAL_IP']"))
    End Sub

    <Fact>
    Public Sub GuardarChecksComposesTheComAndTheServiceRunsWithTheValuesAndAnswersTheConnectionTest()
        ' An empty mandatory field gives the error only after the save has been confirmed, and
        ' nothing is written.
        CfgLib.txtComercio.Text = ""
        Using d As New Dialogs(DialogResult.Yes)
            CfgLib.btnSavePMLib.PerformClick()
            Assert.Equal({"Confirmar: ¿Guardar parámetros y reinciar el servicio?", "Error: Falta valor obligatorio"}, d.Seen.ToArray())
        End Using
        CfgLib.txtComercio.Text = "999008881"
        CfgLib.txtTerminal.Text = "uno"
        Using d As New Dialogs(DialogResult.Yes)
            CfgLib.btnSavePMLib.PerformClick()
            Assert.Contains("Error: Valor numérico obligatorio", d.Seen)
        End Using
        ' Both failed saves left the service config untouched.
        Assert.Equal("YOUR_COD_COMERCIO", Instalacion.ServiceSetting("CodComercio"))

        CfgLib.txtTerminal.Text = "3"
        CfgLib.txtCom2Digits.Text = "12"
        ' The Leave handler is called by reflection because no focus change happens in the test.
        ' It turns the two digits "12" into the saved port string "COM12:,19200,N,8,1".
        Instalacion.CallPrivate(CfgLib, "txtCom2Digits_Leave", Nothing, EventArgs.Empty)
        ' The service is installed first so that the save can stop and restart it. Skip(1) drops
        ' the confirmation prompt from the comparison.
        Instalacion.Bat("sc_instalador.bat")
        Using d As New Dialogs(DialogResult.Yes)
            CfgLib.btnSavePMLib.PerformClick()
            Assert.Equal({"Guardar config: Parámetros guardados correctamente.", "Estado del servicio: Estado: 'Stopped'.", "Estado del servicio: Estado: 'Running'."}, d.Seen.Skip(1).ToArray())
        End Using
        Assert.Equal("999008881", Instalacion.ServiceSetting("CodComercio"))
        Assert.Equal("3", Instalacion.ServiceSetting("Terminal"))
        Assert.Equal("COM12:,19200,N,8,1", Instalacion.ServiceSetting("PuertoComunicaciones"))

        Try
            ' The test waits until the service log says it is serving, then checks that the
            ' service logged the change of merchant value from empty.
            Instalacion.WaitFor(Function() File.Exists(Instalacion.ServiceLog) AndAlso File.ReadAllText(Instalacion.ServiceLog).Contains("Sirviendo peticiones"))
            Assert.Contains("'Comercio' ha cambiado [] => [999008881]", File.ReadAllText(Instalacion.ServiceLog))
            ' The listener answers its one expected request by closing the response. The first
            ' click therefore succeeds against it; after the listener is closed, the second click
            ' cannot connect.
            Dim target As New HttpListener()
            Dim url As String = "http://127.0.0.1:" & Instalacion.FreePort() & "/"
            target.Prefixes.Add(url)
            target.Start()
            target.GetContextAsync().ContinueWith(Sub(c) c.Result.Response.Close())
            Instalacion.SetPM("URL_CHEQUEAR_REDSYS", url)
            Using d As New Dialogs()
                Proxy.btnCheckRedsys.PerformClick()
                target.Close()
                Proxy.btnCheckRedsys.PerformClick()
                Assert.StartsWith("Prueba OK: ", d.Seen(0))
                Assert.Contains("'OK: Conexión satisfactoria contra destino '" & url & "'.'", d.Seen(0))
                Assert.StartsWith("Prueba KO: ", d.Seen(1))
                Assert.Contains("No se pudo conectar", d.Seen(1))
            End Using
        Finally
            ' Uninstalling in Finally leaves later tests with no running service even if an
            ' assertion above failed.
            Instalacion.Desinstalar()
        End Try
        Using d As New Dialogs()
            Proxy.btnCheckRedsys.PerformClick()
            ' With the service gone, the connection test itself fails with an
            ' HttpRequestException.
            Assert.StartsWith("Error: System.Net.Http.HttpRequestException", d.Seen(0))
        End Using
    End Sub

    <Fact>
    Public Sub ConnectionTestNeedsTheListenAddressAndPort()
        CfgLib.txtPortListen.Text = ""
        Using d As New Dialogs()
            Proxy.btnCheckRedsys.PerformClick()
            ' With no listen port, the test stops with a configuration error before any request is
            ' sent.
            Assert.Equal({"Error: Problema de configuración. Faltan datos de conexión al servicio."}, d.Seen.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ConfiguracionOpensTheEditorOnOwnConfigAndRereadsItAfter()
        Dim editorArgs As String = ""
        Dim closer = Threading.Tasks.Task.Run(
            Sub()
                For i As Integer = 1 To 200
                    ' Up to 200 passes, 100 ms apart, scan /proc for a process whose command line
                    ' mentions ConfigEditor.exe. The arguments in cmdline are NUL-separated and
                    ' are turned into spaces. Read errors are ignored because a process can exit
                    ' during the scan.
                    For Each pid As String In Directory.GetDirectories("/proc").Select(Function(d) Path.GetFileName(d)).Where(Function(n) n.All(AddressOf Char.IsDigit))
                        Dim cmd As String = ""
                        Try
                            cmd = File.ReadAllText("/proc/" & pid & "/cmdline").Replace(ChrW(0), " ")
                        Catch
                        End Try
                        If cmd.Contains("ConfigEditor.exe") Then
                            editorArgs = cmd
                            ' After a pause, the own config is edited as the editor would edit it,
                            ' and then the editor is killed. This lets the menu handler return and
                            ' read the file again.
                            Threading.Thread.Sleep(2000)
                            Dim doc As New XmlDocument()
                            doc.Load(Instalacion.OwnConfig)
                            doc.SelectSingleNode("//appSettings/add[@key='PROXY_MANUAL_PORT']").Attributes("value").Value = "3128"
                            doc.Save(Instalacion.OwnConfig)
                            Process.GetProcessById(CInt(pid)).Kill()
                            Return
                        End If
                    Next
                    Threading.Thread.Sleep(100)
                Next
            End Sub)
        ' The setting is read once before the editor opens. The later check of "3128" then shows
        ' it was re-read after the editor closed.
        configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.PROXY_MANUAL_PORT)
        _main.ConfiguraciónToolStripMenuItem.PerformClick()
        closer.Wait()
        Assert.Contains("ConfigEditor.exe " & Instalacion.OwnConfig, editorArgs)
        Assert.Equal("3128", configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.PROXY_MANUAL_PORT))
        ' The port is reset to empty so other tests see the default again.
        Instalacion.SetPM("PROXY_MANUAL_PORT", "")
    End Sub

    <Fact>
    Public Sub AcercaDeShowsTheAboutBoxAndSalirAsksBeforeClosing()
        ' The about box is closed by the Dialogs timer without using a queued answer. The first
        ' exit prompt then gets No, so the form stays open, and the second gets Yes, which closes
        ' and disposes it.
        Using d As New Dialogs(DialogResult.No, DialogResult.Yes)
            _main.AcercaMenuItem.PerformClick()
            Assert.Contains("Configurador Librerías Tpv PC Redsýs", d.Seen(0))
            Assert.Contains("Versión 1.0.0.0", d.Seen(0))
            Assert.Contains("Copyright © Ejemplo Sistemas", d.Seen(0))
            _main.ExitToolStripMenuItem.PerformClick()
            Assert.False(_main.IsDisposed)
            _main.ExitToolStripMenuItem.PerformClick()
            Assert.True(_main.IsDisposed)
            Assert.Equal("Salir: ¿Abandonar la aplicación?", d.Seen(1))
        End Using
    End Sub

    <Fact>
    Public Sub WithTrazasActivasErrorsAreWrittenByLog4Net()
        ' With traces on, the missing listen address is logged at ERROR level in the test output's
        ' log folder. Traces are turned off again before the log is read.
        Instalacion.SetPM("TRAZAS_ACTIVAS", "1")
        CfgLib.txtDirListen.Text = ""
        Using d As New Dialogs()
            Proxy.btnCheckRedsys.PerformClick()
        End Using
        Instalacion.SetPM("TRAZAS_ACTIVAS", "0")
        Dim log As String = File.ReadAllText(Path.Combine(Instalacion.OutDir, "log", "ConfigLibTpvPC.log"))
        Assert.Contains("ERROR", log)
        Assert.Contains("DoTestCnxRedsys- Problema de configuración. Faltan datos de conexión al servicio.", log)
    End Sub
End Class

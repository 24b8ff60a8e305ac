''' <summary>The configurator's jobs on the Windows host, run here on its stand-ins.</summary>
<Collection("Configurador")>
Public Class HostTests
    Implements IDisposable

    ''' <summary>
    ''' Both forms are shown as top-level windows rather than inside the main form. The proxy form
    ''' is given the parameters form it works with.
    ''' </summary>
    Private ReadOnly _lib As frmCfgLib
    Private ReadOnly _proxy As frmCfgProxy
    ''' <summary>
    ''' The service's registration lives in files under Servicios with this prefix. As the
    ''' assertions read them, ".exe" holds the registered exe path, ".lock" the running process id,
    ''' and ".user" the account.
    ''' </summary>
    Private Shared ReadOnly Registro As String = Path.Combine(Instalacion.Servicios, "Http_TpvPC_Redsys")

    ''' <summary>
    ''' Each test starts with no service installed and no service account set. It also gets a
    ''' 50-second limit on waiting for a service state.
    ''' </summary>
    Public Sub New()
        Instalacion.Desinstalar()
        Instalacion.SetPM("CREDENCIALES_SRV_USUARIO", "")
        Instalacion.SetPM("SEGUNDOS_TIEMPO_MAXIMO_ESPERA_ESTADO_SERVICIO", "50")
        _lib = New frmCfgLib() With {.TopLevel = True}
        _lib.Show()
        _proxy = New frmCfgProxy(_lib) With {.TopLevel = True}
        _proxy.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Instalacion.Desinstalar()
        _proxy.Dispose()
        _lib.Dispose()
    End Sub

    ''' <summary>
    ''' This returns the trimmed text of the file named after the account under servicios/proxy,
    ''' which is where the proxy batches record their arguments.
    ''' </summary>
    Private Shared Function Proxy(cuenta As String) As String
        Return File.ReadAllText(Path.Combine(Instalacion.Servicios, "proxy", cuenta)).Trim()
    End Function

    <Fact>
    Public Sub ServiceIsOfferedForInstallThenStartedCheckedStoppedAndUninstalled()
        Using d As New Dialogs(DialogResult.Yes)
            _lib.btnCheckSTSrv.PerformClick()
            ' Checking the state of an uninstalled service offers to install it. Answering Yes
            ' runs the install.
            Assert.Equal("Confirmar: Comprobando estado... El servicio no está instalado. ¿Instalar el servicio?", d.Seen.Single())
        End Using
        Instalacion.WaitFor(Function() File.Exists(Registro & ".exe"))
        Assert.Equal(Path.Combine(Instalacion.Root, "WinSvcWebApiTpvPCRedsys.exe"), File.ReadAllText(Registro & ".exe").Trim())

        Using d As New Dialogs(DialogResult.Yes)
            _lib.btnArrancarSrv.PerformClick()
            _lib.btnCheckSTSrv.PerformClick()
            Assert.Equal({"Confirmar: ¿Arrancar el servicio?", "Estado del servicio: Estado: 'Running'.", "Estado del servicio: Estado: 'Running'."}, d.Seen.ToArray())
        End Using
        ' While the service runs, its process id is in the lock file and its /proc entry exists.
        Dim pid As Integer = CInt(File.ReadAllText(Registro & ".lock").Trim())
        Assert.True(Directory.Exists("/proc/" & pid))

        Using d As New Dialogs(DialogResult.Yes)
            _lib.btnStopService.PerformClick()
            ' Last is used because a confirmation prompt comes before the state report.
            Assert.Equal("Estado del servicio: Estado: 'Stopped'.", d.Seen.Last())
        End Using
        Instalacion.WaitFor(Function() Not Directory.Exists("/proc/" & pid))

        Using d As New Dialogs(DialogResult.Yes)
            _lib.btnUninstallSrv.PerformClick()
            Assert.Equal("Confirmar: ¿Desinstalar el servicio?", d.Seen.Single())
        End Using
        Instalacion.WaitFor(Function() Not File.Exists(Registro & ".exe"))
        ' Once the service is uninstalled, starting it offers to install it again. Both answers
        ' are No, so nothing is installed.
        Using d As New Dialogs(DialogResult.No, DialogResult.No)
            _lib.btnArrancarSrv.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub StartStopServiceBranches()
        Instalacion.Bat("sc_instalador.bat")
        Using d As New Dialogs()
            ' On the installed but stopped service, both calls with True first report Stopped and
            ' never create a lock file.
            _lib.StartStopService(True, True)
            _lib.StartStopService(True, False)
            Assert.Equal({"Estado del servicio: Estado: 'Stopped'.", "Estado del servicio: Estado: 'Stopped'."}, d.Seen.ToArray())
        End Using
        Assert.False(File.Exists(Registro & ".lock"))

        ' The registration now points at an exe that does not exist. With the wait cut to one
        ' second, the start attempt ends in the timeout error.
        File.WriteAllText(Registro & ".exe", Path.Combine(Instalacion.Root, "NoExiste.exe"))
        Instalacion.SetPM("SEGUNDOS_TIEMPO_MAXIMO_ESPERA_ESTADO_SERVICIO", "1")
        Using d As New Dialogs()
            _lib.StartStopService(False, False)
            Assert.Equal("Estado del servicio - ERROR : Time out has expired and the operation has not been completed.", d.Seen.Single())
        End Using
        Using d As New Dialogs(DialogResult.No)
            _lib.StartStopService(True, False)
            ' Once the registration file is deleted, the same call finds no service and asks, with
            ' "Deteniendo...", whether to install it. The No answer declines.
            File.Delete(Registro & ".exe")
            _lib.StartStopService(True, False)
            Assert.Equal("Confirmar: Deteniendo... El servicio no está instalado. ¿Instalar el servicio?", d.Seen.Last())
        End Using
    End Sub

    <Fact>
    Public Sub CambiarUsuarioStoresTheAccountRestartsTheServiceAndLimpiarResetsIt()
        Instalacion.Bat("sc_instalador.bat")
        _proxy.txtCredenSrvUser.Text = ".\pos"
        _proxy.txtCredenSrvPassw.Text = "s3cr3to"
        Using d As New Dialogs(DialogResult.Yes)
            _proxy.btnInstallSrvCredenciales.PerformClick()
            ' Changing the account stops and restarts the service. Skip(1) drops the confirmation.
            Assert.Equal({"Estado del servicio: Estado: 'Stopped'.", "Estado del servicio: Estado: 'Running'."}, d.Seen.Skip(1).ToArray())
        End Using
        Assert.Equal(".\pos", File.ReadAllText(Registro & ".user").Trim())
        Assert.Equal(".\pos", configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.CREDENCIALES_SRV_USUARIO))
        ' The stored password differs from the typed text. A newly opened proxy form turns it back
        ' into the typed text.
        Dim black As String = configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.CREDENCIALES_SRV_PASSWORD)
        Assert.NotEqual("s3cr3to", black)
        Using otro As New frmCfgProxy(_lib) With {.TopLevel = True}
            otro.Show()
            Assert.Equal("s3cr3to", otro.txtCredenSrvPassw.Text)
        End Using

        Using d As New Dialogs(DialogResult.Yes)
            _proxy.btnClearYSaveCreden.PerformClick()
            ' After the second clear, the account reverts to ".\LocalSystem" and the password to
            ' empty.
            _proxy.btnClearYSaveCreden.PerformClick()
            Assert.Equal("Limpiar credenciales: Credenciales limpias.", d.Seen.Last())
        End Using
        Assert.Equal(".\LocalSystem", configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.CREDENCIALES_SRV_USUARIO))
        Assert.Equal("", configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.CREDENCIALES_SRV_PASSWORD))
    End Sub

    <Fact>
    Public Sub ProxyBatchesGetTheArgumentsAndTheServiceIsRestartedAroundChanges()
        Instalacion.Bat("sc_instalador.bat")
        Using d As New Dialogs(DialogResult.Yes)
            _proxy.txtProxyIP.Text = ""
            _proxy.btnProxyManual.PerformClick()
            _proxy.txtProxyIP.Text = "10.0.0.1"
            _proxy.txtProxyPort.Text = ""
            _proxy.btnProxyManual.PerformClick()
            _proxy.txtProxyURLFichero.Text = ""
            _proxy.btnProxyAutoScript.PerformClick()
            ' Each empty field is reported as an error before any batch runs.
            Assert.Equal({"Error: Introduzca IP", "Error: Introduzca PUERTO", "Error: Introduzca URL FICHERO"}, d.Seen.ToArray())
        End Using

        _proxy.txtProxyPort.Text = "3128"
        _proxy.txtProxyExcepciones.Text = ""
        Using d As New Dialogs(DialogResult.Yes)
            _proxy.btnProxyManual.PerformClick()
            Assert.Equal({"Confirmar: El servicio se detendrá y se volverá a iniciar tras la ejecución de la orden. ¿Ejecutar MANUAL_PROXY?",
                          "Estado del servicio: Estado: 'Stopped'.", "Estado del servicio: Estado: 'Running'."}, d.Seen.ToArray())
        End Using
        ' An empty exceptions field reaches the batch as NULL. The file name is the account
        ' without its ".\" prefix, in lower case: "localsystem" here and "pos" below.
        Assert.Equal("MANUAL_PROXY 10.0.0.1:3128 NULL", Proxy("localsystem"))
        Assert.Equal("3128", configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.PROXY_MANUAL_PORT))

        Instalacion.SetPM("CREDENCIALES_SRV_USUARIO", ".\pos")
        _proxy.txtProxyURLFichero.Text = "http://127.0.0.1/proxy.pac"
        Using d As New Dialogs(DialogResult.Yes)
            _proxy.btnProxyAutoScript.PerformClick()
            _proxy.btnProxyInfo.PerformClick()
            ' Only the INFO prompt is checked. The Yes answer was used up by the autoscript
            ' confirmation, and later boxes get OK.
            Assert.Equal("Confirmar: ¿Ejecutar INFO?", d.Seen.Last())
        End Using
        Assert.Equal("AUTOSCRIPT http://127.0.0.1/proxy.pac", Proxy("pos"))
        Using d As New Dialogs(DialogResult.Yes)
            _proxy.btnProxySin.PerformClick()
        End Using
        Assert.Equal("NO_PROXY", Proxy("pos"))

        _proxy.txtProxyExcepciones.Text = "<local>;""x"
        Using d As New Dialogs(DialogResult.Yes)
            _proxy.btnProxyManual.PerformClick()
            ' A double quote in any proxy value is rejected.
            Assert.Contains("Error: Los valores no pueden contener comillas dobles.", d.Seen)
        End Using

        ' Clearing the manual proxy and the script file empties the IP box and all four proxy
        ' settings.
        Using d As New Dialogs(DialogResult.Yes, DialogResult.Yes)
            _proxy.btnProxyManualLimpiar.PerformClick()
            _proxy.btnProxyFicheroLimpiar.PerformClick()
        End Using
        Assert.Equal("", _proxy.txtProxyIP.Text)
        For Each k In {configDefs.IDX_REQ_APP_SETTINGS.PROXY_MANUAL_IP, configDefs.IDX_REQ_APP_SETTINGS.PROXY_MANUAL_PORT, configDefs.IDX_REQ_APP_SETTINGS.PROXY_MANUAL_EXCEPCIONES, configDefs.IDX_REQ_APP_SETTINGS.PROXY_AUTOSCRIPT_URL_FICHERO}
            Assert.Equal("", configDefs.GetPM(k))
        Next
    End Sub

    <Fact>
    Public Sub ComprobarDatafonoFindsThePinPadByVidAndPid()
        ' This builds a tree shaped like the kernel's USB device listing. One device has the
        ' expected ids, with trailing newlines as such files have, and a tty under its interface
        ' folder. Another device has different ids. A top-level interface folder has no id files.
        ' TPVPC_USB_DEVICES points the detection at this tree.
        Dim usb As String = Path.Combine(Instalacion.Root, "usb")
        Dim pinpad As String = Path.Combine(usb, "1-2")
        Directory.CreateDirectory(Path.Combine(pinpad, "1-2:1.0", "tty", "ttyACM0"))
        Directory.CreateDirectory(Path.Combine(usb, "1-2:1.0"))
        Directory.CreateDirectory(Path.Combine(usb, "1-1"))
        File.WriteAllText(Path.Combine(usb, "1-1", "idVendor"), "046d")
        File.WriteAllText(Path.Combine(usb, "1-1", "idProduct"), "c52b")
        File.WriteAllText(Path.Combine(pinpad, "idVendor"), "11ca" & vbLf)
        File.WriteAllText(Path.Combine(pinpad, "idProduct"), "0300" & vbLf)
        File.WriteAllText(Path.Combine(pinpad, "product"), "PIN pad" & vbLf)
        Environment.SetEnvironmentVariable("TPVPC_USB_DEVICES", usb)
        Try
            Using d As New Dialogs()
                _lib.btnCheckVerifone.PerformClick()
                ' The ids are shown in upper case with VID_ and PID_ prefixes, and the port is the
                ' product name followed by the tty name. Seen(1) is used because another dialog
                ' comes first.
                Assert.Equal("Info dispositivo: Se ha detectado un dispositivo con VID=VID_11CA y PID=PID_0300." & vbCrLf & "Está conectado en 'PIN pad (ttyACM0)'." & vbCrLf &
                             "Para comprobar que el número de COM utilizado es realmente '" & _lib.txtCom2Digits.Text & "', puede revisarlo en su administrador de dispositivos.", d.Seen(1))
            End Using
            Directory.Delete(pinpad, True)
            Using d As New Dialogs()
                _lib.btnCheckVerifone.PerformClick()
                Assert.Equal("Info dispositivos: El dispositivo no se ha detectado. ", d.Seen(1))
            End Using
        Finally
            ' Clearing the variable in Finally keeps the tree from leaking into other tests.
            Environment.SetEnvironmentVariable("TPVPC_USB_DEVICES", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub AbrirLogsSaysWhenTheServiceLogIsMissingAndOtherwiseHandsItToTheShell()
        If File.Exists(Instalacion.ServiceLog) Then File.Delete(Instalacion.ServiceLog)
        Using d As New Dialogs()
            _lib.btnOpenLogs.PerformClick()
            ' The error names the path from GetLibFileLogFullName, which must be the same file as
            ' ServiceLog.
            Assert.Equal("Error: No existe el fichero " & configDefs.GetLibFileLogFullName(), d.Seen.Single())
        End Using
        Directory.CreateDirectory(Path.GetDirectoryName(Instalacion.ServiceLog))
        File.WriteAllText(Instalacion.ServiceLog, "traza")
        Using d As New Dialogs()
            _lib.btnOpenLogs.PerformClick()
            ' Once the log exists, it is handed to the shell and no error box appears.
            Assert.DoesNotContain("No existe", d.All)
        End Using
    End Sub
End Class

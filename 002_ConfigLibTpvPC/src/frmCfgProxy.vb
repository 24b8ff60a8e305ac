''' <summary>
''' Provides a child form, hosted inside another form, for editing proxy settings and the Windows
''' service account. It reads the stored values into its text boxes on first load and writes them
''' back through SisConfigWebConfig.SetPM before acting on them. The proxy buttons all go through
''' ExecuteOpcionesProxy, which asks for confirmation and calls m_f.StartStopService around
''' ExecuteBatProxy for every option except INFO. ExecuteBatProxy then runs proxy_&lt;option&gt;.bat
''' from the application folder. Installing credentials follows the same order of store,
''' StartStopService, batch and StartStopService, using ExecuteCambioCredencialesSrv and
''' sc_config.bat. The clear buttons reset only the stored values and text boxes, without running
''' any batch.
''' </summary>
Public Class frmCfgProxy
    ''' <summary>
    ''' Account shown when no user is stored and written back when credentials are cleared;
    ''' ExecuteOpcionesProxy strips the ".\" prefix, so the batch receives "LocalSystem".
    ''' </summary>
    Const USER_SYSTEM_DEF = ".\LocalSystem"
    Public m_f As frmCfgLib
    ''' <summary>
    ''' Guards PintarFormulario so that the settings are loaded and the layout applied only once per
    ''' instance unless a forced call is made.
    ''' </summary>
    Dim m_bPintado As Boolean = False
    ''' <summary>
    ''' Start colour of the diagonal gradient drawn in ME_Paint; it is set only inside
    ''' PintarFormulario.
    ''' </summary>
    Dim m_bckColorDegrad As Color
    Dim m_bckColor As Color

    ''' <summary>
    ''' Keeps the owner form for the service and connection calls, then turns the form into a
    ''' borderless non-top-level control so that it can be placed inside a parent container.
    ''' </summary>
    Public Sub New(f As frmCfgLib)
        m_f = f
        ' The Tag starts as an empty string rather than Nothing.
        Me.Tag = ""
        InitializeComponent()

        '//Establecer como control hijo MDI
        Me.TopLevel = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None

    End Sub

    Private Sub frmCfgProxy_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PintarFormulario(False)

    End Sub

    ''' <summary>
    ''' The only caller is Load, which passes False, so in practice this runs once; passing True
    ''' would re-read every setting and overwrite unsaved edits in the text boxes.
    ''' </summary>
    Private Sub PintarFormulario(bfForce As Boolean)

        If m_bPintado = False OrElse bfForce = True Then

            m_bPintado = True
            ' The form stays hidden and its layout suspended while the boxes are filled and
            ' docked, so the intermediate states are never drawn.
            Me.Visible = False

            m_bckColorDegrad = Color.GhostWhite
            m_bckColor = Color.OldLace

            Me.SuspendLayout()
            ' Fill docking makes the form take the whole client area of whatever container hosts
            ' it.
            Me.Dock = DockStyle.Fill

            FillCtls()

            UsoGeneral.UG.PonFocoStartSinSeleccionar(txtCredenSrvUser)

            Me.ResumeLayout()
            Me.Visible = True
        End If

    End Sub

    Private Sub FillCtls()
        ' Each box is filled from its stored setting with the second GetPM argument as False; the
        ' proxy values are shown exactly as stored.
        txtProxyIP.Text = configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.PROXY_MANUAL_IP, False)
        txtProxyPort.Text = configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.PROXY_MANUAL_PORT, False)
        txtProxyExcepciones.Text = configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.PROXY_MANUAL_EXCEPCIONES, False)

        txtProxyURLFichero.Text = configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.PROXY_AUTOSCRIPT_URL_FICHERO, False)

        txtCredenSrvUser.Text = configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.CREDENCIALES_SRV_USUARIO, False)
        ' A stored user that is empty or only spaces is displayed as the default account; for
        ' example, "  " becomes ".\LocalSystem".
        If Trim(txtCredenSrvUser.Text) = "" Then
            txtCredenSrvUser.Text = USER_SYSTEM_DEF
        End If
        ' The stored password passes through GetWhitePass for display; the install button stores
        ' the box text through GetBlackPass, while the clear button stores "" directly.
        txtCredenSrvPassw.Text = MyMagic.GetWhitePass(configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.CREDENCIALES_SRV_PASSWORD, False))

        Me.HScroll = False

        '//Actualizar el título de la ventana MDI 
        If Not Me.Parent Is Nothing Then
            ' Copies the form's caption to the hosting container whenever one exists at load time.
            Me.Parent.Text = Me.Text
        End If
    End Sub

    ''' <summary>
    ''' sender is this form, so the whole client area is painted with a gradient running from the
    ''' GhostWhite corner to the OldLace corner; the brush is created and disposed on every paint.
    ''' </summary>
    Private Sub ME_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        On Error Resume Next

        Me.SuspendLayout()

        Dim c As Control = sender
        Dim br As New System.Drawing.Drawing2D.LinearGradientBrush(c.ClientRectangle, m_bckColorDegrad, m_bckColor, Drawing2D.LinearGradientMode.ForwardDiagonal)
        e.Graphics.FillRectangle(br, c.ClientRectangle)
        br.Dispose()

        Me.ResumeLayout()

    End Sub

    Private Sub btnClearYSaveCreden_Click(sender As Object, e As EventArgs) Handles btnClearYSaveCreden.Click
        On Error Resume Next

        ' Nothing to clear when the user is exactly the default (a case-sensitive match with no
        ' trimming) and the password is blank; the user is informed and nothing is saved.
        If txtCredenSrvUser.Text = USER_SYSTEM_DEF AndAlso Trim(txtCredenSrvPassw.Text) = "" Then
            MessageBox.Show("Credenciales limpias.", "Limpiar credenciales", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If MessageBox.Show("Se van a limpiar las credenciales almacenadas en esta configuración. Esto no afecta al servicio. ¿Limpiar?", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <>
            Windows.Forms.DialogResult.Yes Then Exit Sub

        ' Only the stored configuration changes here; the service is neither stopped nor
        ' reconfigured, as the prompt states.
        txtCredenSrvUser.Text = USER_SYSTEM_DEF
        txtCredenSrvPassw.Text = ""
        SistemaConfiguracion.SisConfigWebConfig.SetPM(configDefs.IDX_REQ_APP_SETTINGS.CREDENCIALES_SRV_USUARIO.ToString, txtCredenSrvUser.Text)
        SistemaConfiguracion.SisConfigWebConfig.SetPM(configDefs.IDX_REQ_APP_SETTINGS.CREDENCIALES_SRV_PASSWORD.ToString, txtCredenSrvPassw.Text)
    End Sub
    Private Sub btnInstallSrvCredenciales_Click(sender As Object, e As EventArgs) Handles btnInstallSrvCredenciales.Click
        Dim cFunc As String = "btnInstallSrvCredenciales - "

        ' The blank user is replaced before confirming, so the default account is both stored and
        ' passed to sc_config.bat.
        If Trim(txtCredenSrvUser.Text) = "" Then
            txtCredenSrvUser.Text = USER_SYSTEM_DEF
        End If
        If MessageBox.Show("El servicio se va a detener. " & _
                           "Se van a establecer las credenciales indicadas y luego se volverá a intentar arrancar. ¿Ejecutar acciones?", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <>
            Windows.Forms.DialogResult.Yes Then Exit Sub


        Try
            ' The values are saved before the service is touched, so they remain stored even if a
            ' later step fails.
            SistemaConfiguracion.SisConfigWebConfig.SetPM(configDefs.IDX_REQ_APP_SETTINGS.CREDENCIALES_SRV_USUARIO.ToString, txtCredenSrvUser.Text)
            ' Only the stored copy goes through GetBlackPass; ExecuteCambioCredencialesSrv reads
            ' the plain text box value for the batch.
            Dim black_w As String = MyMagic.GetBlackPass(txtCredenSrvPassw.Text)
            SistemaConfiguracion.SisConfigWebConfig.SetPM(configDefs.IDX_REQ_APP_SETTINGS.CREDENCIALES_SRV_PASSWORD.ToString, black_w)

            Me.Cursor = Cursors.WaitCursor
            ' The order is StartStopService(True), then the batch, then StartStopService(False).
            ' ExecuteCambioCredencialesSrv catches its own errors, so the second call still runs
            ' after a failed batch. An exception from the first call skips both later steps.
            m_f.StartStopService(True, False)
            Me.Cursor = Cursors.Default

            Me.Cursor = Cursors.WaitCursor
            ExecuteCambioCredencialesSrv()
            Me.Cursor = Cursors.Default

            Me.Cursor = Cursors.WaitCursor
            m_f.StartStopService(False, False)
            Me.Cursor = Cursors.Default

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            MainMDI.DoTrace(SistemaTrazas.SisTrazasGen.NIVEL_TRAZAS.ERROR, cFunc & ex.ToString)

        End Try
        ' The cursor is reset here as well, because the catch path leaves it at whatever value it
        ' had when the exception occurred.
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub txtCredenSrvPassw_Enter(sender As Object, e As EventArgs) Handles txtCredenSrvPassw.Enter
        On Error Resume Next
        ' BeginInvoke defers the change until focus handling has finished; the password is shown
        ' in clear while the box has focus and masked again on Leave.
        txtCredenSrvPassw.BeginInvoke(Sub()
                                          txtCredenSrvPassw.UseSystemPasswordChar = False
                                      End Sub)

    End Sub
    Private Sub txtCredenSrvPassw_Leave(sender As Object, e As EventArgs) Handles txtCredenSrvPassw.Leave
        On Error Resume Next
        txtCredenSrvPassw.BeginInvoke(Sub()
                                          txtCredenSrvPassw.UseSystemPasswordChar = True
                                      End Sub)

    End Sub
    Private Sub ExecuteCambioCredencialesSrv()
        Dim cFunc As String = "ExecuteCambioCredencialesSrv"
        Me.Cursor = Cursors.WaitCursor
        Try
            ' The service name comes from the stored settings, while the user and password come
            ' from the text boxes.
            Dim serv As String = configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.LIBRERIA_ALERTA_NOMBRE_SERVICIO_WINDOWS, False)
            Dim user As String = txtCredenSrvUser.Text
            Dim pass As String = txtCredenSrvPassw.Text

            ' Each value is wrapped in double quotes on the command line, so an embedded quote
            ' would shift the arguments. For example, user .\LocalSystem with an empty password
            ' gives "Svc" ".\LocalSystem" "" for a service named Svc.
            If InStr(serv & user & pass, """") > 0 Then
                Throw New ArgumentException("Los valores no pueden contener comillas dobles.")
            End If

            Dim loArgs As String = String.Format("""{0}"" ""{1}"" ""{2}""", serv, user, pass)

            ' The batch must sit in the folder returned by GetAppPath.
            Dim bat As String = UsoGeneral.UG.GetAppPath & "\sc_config.bat"

            Dim psi As New ProcessStartInfo(bat)
            psi.CreateNoWindow = False
            psi.Arguments = loArgs
            psi.WindowStyle = ProcessWindowStyle.Normal

            ' The batch is waited for, so the service starts with the new account; its exit code
            ' is not checked.
            Using foProcess As Process = Process.Start(psi)
                foProcess.WaitForExit()
            End Using

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            MainMDI.DoTrace(SistemaTrazas.SisTrazasGen.NIVEL_TRAZAS.ERROR, cFunc & ex.ToString)

        End Try
        Me.Cursor = Cursors.Default

    End Sub

    Private Sub btnProxyInfo_Click(sender As Object, e As EventArgs) Handles btnProxyInfo.Click
        ExecuteOpcionesProxy(OPCION_PROXY.INFO)
    End Sub

    ''' <summary>
    ''' IP and port are required and trimmed; the exceptions field may be empty, and ExecuteBatProxy
    ''' substitutes "NULL" for it.
    ''' </summary>
    Private Sub btnProxyManual_Click(sender As Object, e As EventArgs) Handles btnProxyManual.Click
        Dim ip As String = Trim(txtProxyIP.Text)
        If ip = "" Then
            MessageBox.Show("Introduzca IP", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtProxyIP.Focus()
            Exit Sub
        End If
        Dim port As String = Trim(txtProxyPort.Text)
        If port = "" Then
            MessageBox.Show("Introduzca PUERTO", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtProxyPort.Focus()
            Exit Sub
        End If

        Dim excep As String = Trim(txtProxyExcepciones.Text)

        'grabar previo
        SistemaConfiguracion.SisConfigWebConfig.SetPM(configDefs.IDX_REQ_APP_SETTINGS.PROXY_MANUAL_IP.ToString, ip)
        SistemaConfiguracion.SisConfigWebConfig.SetPM(configDefs.IDX_REQ_APP_SETTINGS.PROXY_MANUAL_PORT.ToString, port)
        SistemaConfiguracion.SisConfigWebConfig.SetPM(configDefs.IDX_REQ_APP_SETTINGS.PROXY_MANUAL_EXCEPCIONES.ToString, excep)

        ' The values have already been saved, so they persist even if the user declines the
        ' confirmation that follows.
        ExecuteOpcionesProxy(OPCION_PROXY.MANUAL_PROXY, ip, port, excep)

    End Sub

    Private Sub btnProxyAutoScript_Click(sender As Object, e As EventArgs) Handles btnProxyAutoScript.Click
        Dim url_fichero As String = Trim(txtProxyURLFichero.Text)
        If url_fichero = "" Then
            MessageBox.Show("Introduzca URL FICHERO", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtProxyURLFichero.Focus()
            Exit Sub
        End If
        SistemaConfiguracion.SisConfigWebConfig.SetPM(configDefs.IDX_REQ_APP_SETTINGS.PROXY_AUTOSCRIPT_URL_FICHERO.ToString, url_fichero)

        ' IP, PORT and Excepciones are omitted and default to "".
        ExecuteOpcionesProxy(OPCION_PROXY.AUTOSCRIPT, , , , url_fichero)

    End Sub
    Private Sub ExecuteOpcionesProxy(op As OPCION_PROXY,
                                     Optional IP As String = "",
                                     Optional PORT As String = "",
                                     Optional Excepciones As String = "",
                                     Optional url_fichero As String = "")
        ' The prompt uses the enum member name, for example "¿Ejecutar NO_PROXY?"; every option
        ' other than INFO also gets the stop-and-restart warning.
        Dim strMsgYesNo As String = "¿Ejecutar " & op.ToString & "?"
        If op <> OPCION_PROXY.INFO Then
            strMsgYesNo = "El servicio se detendrá y se volverá a iniciar tras la ejecución de la orden. " & strMsgYesNo
        End If

        If MessageBox.Show(strMsgYesNo, "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <>
            Windows.Forms.DialogResult.Yes Then Exit Sub

        Dim cFunc As String = "ExecuteOpcionesProxy - " & op.ToString

        ' The user comes from the stored setting rather than the text box, so unsaved edits in
        ' txtCredenSrvUser are ignored. An empty value becomes "localsystem"; otherwise every ".\"
        ' is removed, so ".\LocalSystem" becomes "LocalSystem".
        Dim strfUser As String = configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.CREDENCIALES_SRV_USUARIO, False)
        If String.IsNullOrEmpty(strfUser) Then
            strfUser = "localsystem"
        Else
            strfUser = Replace(strfUser, ".\", "")
        End If

        Try
            ' INFO runs its batch without stopping or restarting the service.
            If op <> OPCION_PROXY.INFO Then
                Me.Cursor = Cursors.WaitCursor
                m_f.StartStopService(True, False)
                Me.Cursor = Cursors.Default
            End If

            Me.Cursor = Cursors.WaitCursor
            ExecuteBatProxy(strfUser, IP, PORT, Excepciones, url_fichero, op)
            Me.Cursor = Cursors.Default

            If op <> OPCION_PROXY.INFO Then
                Me.Cursor = Cursors.WaitCursor
                m_f.StartStopService(False, False)
                Me.Cursor = Cursors.Default
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            MainMDI.DoTrace(SistemaTrazas.SisTrazasGen.NIVEL_TRAZAS.ERROR, cFunc & ex.ToString)

        End Try
        Me.Cursor = Cursors.Default

    End Sub
    Private Sub ExecuteBatProxy(strfUser As String, IP As String, PORT As String, Excepciones As String, URL_Fichero As String, op As OPCION_PROXY)
        Dim cFunc As String = "ExecuteBatProxy"

        Try

            ' The same rule as for the credentials applies: a double quote in any value would
            ' break the quoting applied below.
            If InStr(strfUser & IP & PORT & Excepciones & URL_Fichero, """") > 0 Then
                Throw New ArgumentException("Los valores no pueden contener comillas dobles.")
            End If

            ' The user is always the first argument, and NO_PROXY and INFO receive only this
            ' argument.
            Dim loArgs As String = String.Format("""{0}""", strfUser)

            If op = OPCION_PROXY.MANUAL_PROXY Then
                If Trim(Excepciones) = "" Then Excepciones = "NULL"
                loArgs &= String.Format(" ""{0}:{1}"" ""{2}""", IP, PORT, Excepciones)
            ElseIf op = OPCION_PROXY.AUTOSCRIPT Then
                loArgs &= String.Format(" ""{0}"" ", URL_Fichero)
            End If

            ' The file name comes from the enum member name; for example, MANUAL_PROXY runs
            ' proxy_MANUAL_PROXY.bat, so renaming a member requires renaming its batch.
            Dim bat As String = "proxy_" & op.ToString
            bat = UsoGeneral.UG.GetAppPath & "\" & bat & ".bat"

            Dim psi As New ProcessStartInfo(bat)
            psi.CreateNoWindow = False
            psi.Arguments = loArgs
            psi.WindowStyle = ProcessWindowStyle.Normal

            ' A change is waited for, so the service restarts with it; INFO, which waits for a key,
            ' is not.
            Using foProcess As Process = Process.Start(psi)
                If op <> OPCION_PROXY.INFO Then foProcess.WaitForExit()
            End Using

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            MainMDI.DoTrace(SistemaTrazas.SisTrazasGen.NIVEL_TRAZAS.ERROR, cFunc & ex.ToString)
        End Try
        Me.Cursor = Cursors.Default

    End Sub

    Private Sub btnProxyManualLimpiar_Click(sender As Object, e As EventArgs) Handles btnProxyManualLimpiar.Click
        ' When all three boxes are already blank, the handler returns without any message, unlike
        ' the credentials clear.
        If Trim(txtProxyIP.Text) = "" AndAlso Trim(txtProxyPort.Text) = "" AndAlso Trim(txtProxyExcepciones.Text) = "" Then
            Exit Sub
        End If
        If MessageBox.Show("Se van a limpiar los datos de PROXY MANUAL almacenados en esta configuración. Esto no afecta al servicio. ¿Limpiar?", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <>
            Windows.Forms.DialogResult.Yes Then Exit Sub

        txtProxyIP.Text = ""
        txtProxyPort.Text = ""
        txtProxyExcepciones.Text = ""

        ' Empty strings are stored, and FillCtls shows them as empty on the next load.
        SistemaConfiguracion.SisConfigWebConfig.SetPM(configDefs.IDX_REQ_APP_SETTINGS.PROXY_MANUAL_IP.ToString, "")
        SistemaConfiguracion.SisConfigWebConfig.SetPM(configDefs.IDX_REQ_APP_SETTINGS.PROXY_MANUAL_PORT.ToString, "")
        SistemaConfiguracion.SisConfigWebConfig.SetPM(configDefs.IDX_REQ_APP_SETTINGS.PROXY_MANUAL_EXCEPCIONES.ToString, "")

    End Sub

    Private Sub btnProxyFicheroLimpiar_Click(sender As Object, e As EventArgs) Handles btnProxyFicheroLimpiar.Click
        ' A blank URL means there is nothing to clear, and the handler returns silently.
        If Trim(txtProxyURLFichero.Text) = "" Then
            Exit Sub
        End If
        If MessageBox.Show("Se van a limpiar los datos de FICHERO PROXY almacenados en esta configuración. Esto no afecta al servicio. ¿Limpiar?", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <>
            Windows.Forms.DialogResult.Yes Then Exit Sub

        txtProxyURLFichero.Text = ""
        SistemaConfiguracion.SisConfigWebConfig.SetPM(configDefs.IDX_REQ_APP_SETTINGS.PROXY_AUTOSCRIPT_URL_FICHERO.ToString, "")

    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    Private Sub frmCfgProxy_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Character 27 is Escape, which closes the form.
        If e.KeyChar = ChrW(27) Then
            Me.Close()
        End If
    End Sub

    Private Sub btnProxySin_Click(sender As Object, e As EventArgs) Handles btnProxySin.Click
        ' NO_PROXY passes no proxy data, so its batch receives only the user argument.
        ExecuteOpcionesProxy(OPCION_PROXY.NO_PROXY)
    End Sub

    Private Sub btnCheckRedsys_Click(sender As Object, e As EventArgs) Handles btnCheckRedsys.Click
        ' The wait cursor is shown for the duration of the owner form's connection test.
        Me.Cursor = Cursors.WaitCursor
        m_f.DoTestCnxRedsys()
        Me.Cursor = Cursors.Default
    End Sub

End Class

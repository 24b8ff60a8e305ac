' Shows, checks and saves a library's configuration parameters, and controls the Windows service
' that uses them. On Load, PintarFormulario fetches the parameter Hashtable from configDefs, and
' FillCtls copies it into the text boxes by LIB_PM order. Saving validates through PMEstanOK,
' writes each value with configDefs.SaveLibPM, then stops and starts the service through
' StartStopService so it reloads the file. The connection test posts an XML request to the listen
' address and port typed on the form. DoTestCnxRedsys leaves its HTTP response and stopwatch in
' fields, and TrataRsp reads them, so it must run right after the call.
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports System.Xml


Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices

Imports log4net
Imports ConfigLibTpvPC.SistemaTrazas.SisTrazasGen
Imports ConfigLibTpvPC.UsoGeneral

Public Class frmCfgLib
    ''' <summary>
    ''' The member order is a contract: FillCtls turns each index into a member name and uses it as
    ''' the Hashtable key for the text box at the same position, and the names are also the keys
    ''' passed to SaveLibPM. Reordering or inserting members shifts which value lands in which box.
    ''' </summary>
    Public Enum LIB_PM
        CodComercio
        ClaveFirma
        VersionProtocoloTpvPC
        Terminal
        DireccionEscucha
        PuertoEscucha
        PuertoComunicaciones
    End Enum
    ''' <summary>
    ''' Holds the last HTTP reply from DoTestCnxRedsys. TrataRsp reads this field rather than a
    ''' parameter to get the status code.
    ''' </summary>
    Private m_HttpResponse As HttpResponseMessage = Nothing


    ''' <summary>
    ''' Times the POST plus body read in DoTestCnxRedsys. TrataRsp reads its elapsed milliseconds
    ''' for the log lines, so it is not reset between those two steps.
    ''' </summary>
    Private m_sTTakenCallWS As Stopwatch = New Stopwatch
    ''' <summary>
    ''' Set on the first paint so a later Load does not rebuild the form unless PintarFormulario is
    ''' called with bfForce.
    ''' </summary>
    Private m_bPintado As Boolean = False
    Private m_bckColorDegrad As Color
    Private m_bckColor As Color

    ''' <summary>
    ''' Parameter values keyed by LIB_PM member name. It is filled in PintarFormulario and must be
    ''' loaded before FillCtls reads it.
    ''' </summary>
    Private m_htLibPM As Hashtable
    Private m_baseRutaInstallLib As String = ""
    ''' <summary>
    ''' Last URL built by DoTestCnxRedsys. It is reused in every TrataRsp message so the user sees
    ''' which endpoint answered.
    ''' </summary>
    Private m_URL_TestCnxRedsys As String = ""

    ''' <summary>
    ''' Builds the form borderless and non-top-level so it can be placed inside another container
    ''' and fill it.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        Me.Tag = ""
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.TopLevel = False   'a false para que la formas se adapte al tamaño del panelPadre
        Me.FormBorderStyle = FormBorderStyle.None


    End Sub
    ''' <summary>
    ''' Returns "description-version" for the file at f. On any failure, such as a missing file, it
    ''' logs and returns "Error: " plus the message, so the version box still gets one line per
    ''' file.
    ''' </summary>
    Private Function GetVersionInfo(f As String) As String
        Try
            'not working in installShield - false 
            Dim v As FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(f)
            Return v.FileDescription & "-" & v.FileVersion
        Catch ex As Exception
            MainMDI.DoTrace(NIVEL_TRAZAS.ERROR, ex.ToString())
            Return "Error: " & ex.Message
        End Try
    End Function

    Private Sub frmCfgLib_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PintarFormulario(False)
    End Sub

    ''' <summary>
    ''' Builds the form once: hides it, loads the parameters, fills the controls, writes the version
    ''' text, then shows it again. bfForce lets a caller rebuild after the first time.
    ''' </summary>
    Private Sub PintarFormulario(bfForce As Boolean)
        Dim strAppName As String
        If Not m_bPintado OrElse bfForce Then
            m_bPintado = True
            ' The form stays hidden and layout stays suspended until the end, so the half-filled
            ' form is never drawn.
            Me.Visible = False
            m_bckColor = Color.FromArgb(1, 185, 213, 220)
            m_bckColorDegrad = Color.GhostWhite
            Me.SuspendLayout()
            Me.Dock = DockStyle.Fill


            ' Must come before FillCtls, which indexes this table.
            m_htLibPM = configDefs.GetLibConfigParams()
            strAppName = configDefs.GetLibFileExeFullName()

            Dim libLatenteFullName = configDefs.GetLibFileDllLatenteFullName()


            FillCtls()

            txtV.Left = 0
            txtV.Multiline = True
            txtV.BackColor = Color.GhostWhite

            txtV.Text = "Librería Alerta Versión: " & GetVersionInfo(strAppName) & vbCrLf & _
                "Librerías Redsýs Versión: " & GetVersionInfo(libLatenteFullName) & vbCrLf & _
                "Esta Aplicación Versión: " & GetVersionInfo(UG.GetAppFullName()) & vbCrLf & _
                My.Application.Info.Copyright


            txtV.Dock = DockStyle.Bottom

            ' Focus goes to the merchant-code box, the first field that PMEstanOK checks.
            UG.PonFocoStartSinSeleccionar(txtComercio)
            Me.ResumeLayout()
            Me.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Copies the parameter table into the seven text boxes, then derives the COM digits and copies
    ''' the form caption to the parent.
    ''' </summary>
    Private Sub FillCtls()
        Dim listaInputTXTBOX As List(Of TextBox)

        listaInputTXTBOX = New List(Of TextBox)
        listaInputTXTBOX.Add(txtComercio)
        listaInputTXTBOX.Add(txtClaveFirma)
        listaInputTXTBOX.Add(txtVersion)
        listaInputTXTBOX.Add(txtTerminal)

        listaInputTXTBOX.Add(txtDirListen)
        listaInputTXTBOX.Add(txtPortListen)
        listaInputTXTBOX.Add(txtPuertoCOM)

        ' Position ii in the list is cast to LIB_PM, so txtComercio gets key "CodComercio",
        ' txtPuertoCOM gets key "PuertoComunicaciones", and so on. A key missing from the table
        ' gives Nothing, which the TextBox shows as empty.
        For ii = 0 To listaInputTXTBOX.Count - 1
            listaInputTXTBOX(ii).Text = CStr(m_htLibPM(CType(ii, LIB_PM).ToString))
        Next

        ' Must run after txtPuertoCOM is filled, because it derives txtCom2Digits from that text.
        CogeComNumber()


        Me.HScroll = False
        ' The form is hosted in a parent container, so the caption is shown there.
        If Me.Parent IsNot Nothing Then
            Me.Parent.Text = Me.Text
        End If
    End Sub

    ''' <summary>
    ''' Paints a diagonal gradient from GhostWhite to m_bckColor over the whole client area.
    ''' </summary>
    Private Sub ME_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        ' Drawing errors are skipped. For example, a zero-size client rectangle makes the
        ' LinearGradientBrush constructor throw, and the paint is then left out rather than
        ' raising.
        On Error Resume Next
        Dim ctlRef As Control
        Me.SuspendLayout()
        ctlRef = CType(sender, Control)
        Using br As LinearGradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(ctlRef.ClientRectangle, m_bckColorDegrad, m_bckColor, LinearGradientMode.ForwardDiagonal)
            e.Graphics.FillRectangle(br, ctlRef.ClientRectangle)
        End Using

        Me.ResumeLayout()
    End Sub
#Region "datáfono"
    ''' <summary>
    ''' Shows the configured USB vendor and product IDs, then asks MisDevices to look for that
    ''' device, passing the COM digits from txtCom2Digits.
    ''' </summary>
    Private Sub btnCheckVerifone_Click(sender As Object, e As EventArgs) Handles btnCheckVerifone.Click
        Me.Cursor = Cursors.WaitCursor
        Try
            Dim strVID As String = configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.DATAFONO_USB_VID, False)
            Dim strPID As String = configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.DATAFONO_USB_PID, False)

            MessageBox.Show(String.Format("En base a los parámetros configurados, se va a buscar un dispositivo UBC con {0}='{1}' y {2}='{3}'",
                                          configDefs.IDX_REQ_APP_SETTINGS.DATAFONO_USB_VID.ToString(),
                                          strVID,
                                          configDefs.IDX_REQ_APP_SETTINGS.DATAFONO_USB_PID.ToString(),
                                          strPID
                                          ),
                            "Chequear dispositivo", MessageBoxButtons.OK, MessageBoxIcon.Information)

            MisDevices.GetUSBInfo(strVID, strPID, txtCom2Digits.Text)
        Catch ex As Exception
            ' The cursor is restored before the error box, so the box is not shown with the wait
            ' cursor.
            Me.Cursor = Cursors.Default
            MessageBox.Show(ex.Message, "Excepción", MessageBoxButtons.OK, MessageBoxIcon.Error)

            MainMDI.DoTrace(NIVEL_TRAZAS.INFO, ex.ToString())
        End Try
        Me.Cursor = Cursors.Default


    End Sub

#End Region

#Region "TestRedsys"
    ''' <summary>
    ''' Posts a test request to the local listener whose address and port are typed on the form, not
    ''' the saved ones, then hands the reply to TrataRsp.
    ''' </summary>
    Public Sub DoTestCnxRedsys()

        Dim strfTitulo As String = "DoTestCnxRedsys- "

        Dim strRsp As String = ""
        Dim strError As String = ""

        ' Both listen fields are required to build the URL, and the user gets a message instead of
        ' a malformed Uri exception.
        If String.IsNullOrEmpty(txtDirListen.Text) OrElse String.IsNullOrEmpty(txtPortListen.Text) Then
            strError = "Problema de configuración. Faltan datos de conexión al servicio."
            MessageBox.Show(strError, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            MainMDI.DoTrace(NIVEL_TRAZAS.ERROR, strfTitulo & strError)

            Exit Sub
        End If

        Try
            Using _Client As New HttpClient()

                Dim strUrlChequearRedsys As String = configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.URL_CHEQUEAR_REDSYS, False)
                ' Timeout in whole seconds. A non-numeric setting makes CInt throw, and the outer
                ' Catch reports it.
                Dim strTimeOutTest As String = configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.SEGUNDOS_TIEMPO_MAXIMO_ESPERA_RESPUESTA_TEST_URL_REDSYS, True)
                Dim strFuncionTest As String = configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.FUNCION_TEST_WS, False)

                Dim currentTimeOutWS As TimeSpan =
                            TimeSpan.FromSeconds(CInt(strTimeOutTest))

                m_URL_TestCnxRedsys = "http://" & txtDirListen.Text & ":" & txtPortListen.Text & "/" & strFuncionTest
                strfTitulo = strfTitulo & m_URL_TestCnxRedsys

                Dim objRequestTest As New requestOperacion()


                '**********************************************************************
                '*** Peticion 
                objRequestTest.url = strUrlChequearRedsys
                ' URL_CHEQUEAR_REDSYS travels inside the request body. The request itself goes to the
                ' local listener URL built above.
                Dim strxml As String = UG.XmlObj2String(objRequestTest, objRequestTest.ReqRootNodeName)
                Dim otestRedsysFullREq As StringBuilder = New StringBuilder()
                otestRedsysFullREq.Append(strxml)
                ' The XML is sent as UTF-8 bytes with no Content-Type header, because
                ' ByteArrayContent sets none.
                Dim httpContent As System.Net.Http.HttpContent = New ByteArrayContent(System.Text.Encoding.UTF8.GetBytes(otestRedsysFullREq.ToString()))

                ' The timeout must be set before the first request; HttpClient does not allow
                ' changing it afterwards.
                _Client.Timeout = currentTimeOutWS
                _Client.BaseAddress = New Uri(m_URL_TestCnxRedsys)
                m_sTTakenCallWS.Restart()
                ' An empty relative URI makes the POST go to BaseAddress itself. Calling .Result
                ' blocks the UI thread until the reply arrives or the timeout expires.
                m_HttpResponse = _Client.PostAsync("", httpContent).Result()
                strRsp = m_HttpResponse.Content.ReadAsStringAsync().Result()
                m_sTTakenCallWS.Stop()

                ' Runs only after m_HttpResponse and the stopwatch are set above, since TrataRsp
                ' reads both fields.
                TrataRsp(strRsp)
            End Using
        Catch ex As Exception
            'Si se cuelga en el Postasync o en el ReadAsString dentro del USING, además del cn.Text(txtdirlisten.text) sigue haciendo un POST y hasta que no vuelve, no salta la excepcion ( que previamente se ve que si se ha planteado).
            MessageBox.Show(If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, ex.ToString), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' .Result wraps failures, timeouts included, in an AggregateException, so the box
            ' above prefers the inner exception while the log keeps the full one.
            MainMDI.DoTrace(NIVEL_TRAZAS.ERROR, strfTitulo & ex.ToString())
        Finally
            ' Stops the stopwatch when an exception skipped the Stop call inside the Using block.
            If m_sTTakenCallWS.IsRunning Then m_sTTakenCallWS.Stop()
        End Try

    End Sub

    ''' <summary>
    ''' Turns the reply into a user message and returns True when a successful response was parsed,
    ''' whether the service answered OK or KO. It returns False when there was no response, the HTTP
    ''' status failed, or parsing threw.
    ''' </summary>
    Private Function TrataRsp(ByVal strfRsp As String) As Boolean


        Dim strError As String = ""
        Dim bRdo As Boolean = False

        Dim strfTitulo As String = "TrataRsp- "

        Dim strRsp As String = ""
        If IsNothing(m_HttpResponse) Then
            strError = "Sin respuesta en " & vbCrLf & vbCrLf & m_URL_TestCnxRedsys
            MessageBox.Show(strError, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            MainMDI.DoTrace(NIVEL_TRAZAS.ERROR, strfTitulo & strError)
            Return False
        Else
            MainMDI.DoTrace(NIVEL_TRAZAS.INFO, strfTitulo & "****Tenemos respuesta  (Ttaken=" & m_sTTakenCallWS.ElapsedMilliseconds.ToString() & ")")

            ' Only 2xx replies are parsed. Any other status goes to the Else branch with its
            ' numeric code, for example "404 - 'NotFound'".
            If m_HttpResponse.IsSuccessStatusCode Then
                Dim doc As XmlDocument = New XmlDocument()
                Try
                    doc.LoadXml(strfRsp)
                    ' Used only for the log: it puts each tag on its own tabbed line, so
                    ' "<a><b>1</b></a>" logs as "<a>", "<b>1</b></a>" on separate lines.
                    Dim strrespuestaFmted As String = "" & vbCrLf & vbTab & strfRsp.Replace("><", ">" & vbCrLf & vbTab & "<")

                    MainMDI.DoTrace(NIVEL_TRAZAS.INFO, strfTitulo & "****RSP  " & strrespuestaFmted)
                    Dim inum As Integer = 0
                    Dim strFieldValue As String = ""
                    Dim strFieldName As String = ""
                    Dim workNode As XmlNode = Nothing
                    Dim objResponseTest As New responseOperacion()
                    ' Walks every FIELDS_NAME index below EndOfFields. Each name is matched by
                    ' XPath anywhere in the document, and the first match wins.
                    For inum = 0 To Convert.ToInt32(responseOperacion.FIELDS_NAME.EndOfFields) - 1
                        strFieldName = [Enum].GetName(GetType(responseOperacion.FIELDS_NAME), inum)    'nombre de los campos. en realidad no lo usamos por que realmente vamos a tomar la información de su respuesta xml (por tag getelementbyname)
                        'el codigoProducto trae 2 hijos, el value="7" y el "mensaje" txtAddOnInf. hemos de recuperar estos datos del "hijo" (value + mensaje)

                        workNode = doc.SelectSingleNode(".//" & strFieldName)
                        ' Uses the first child's Value, which is the text for a text node and
                        ' Nothing when that child is an element. A missing tag or a tag with no
                        ' children gives "".
                        If Not workNode Is Nothing AndAlso workNode.HasChildNodes Then
                            workNode = workNode.FirstChild()
                            strFieldValue = workNode.Value
                        Else
                            strFieldValue = ""  'si el campo no llega en la respuesta, lo dejamos en blanco para que se cargue el vacio pero nunca una respuesta basura de otros campos o historico.;
                        End If

                        ' Stores the value by enum index, so FIELDS_NAME order must match the
                        ' SetById mapping.
                        objResponseTest.SetById(inum, strFieldValue)

                    Next
                    bRdo = True
                    Dim strRdoTipo As String
                    strRsp = "RESPUESTA del SERVICIO " & vbCrLf & vbCrLf & m_URL_TestCnxRedsys & vbCrLf & vbCrLf & vbCrLf & "'" & objResponseTest.ToString & "'"

                    ' The comparison is exact and case-sensitive. Anything other than "OK",
                    ' including an empty value when the tag is missing, is reported as a KO test.
                    If objResponseTest.resultado.codigoRespuesta = "OK" Then
                        strRdoTipo = "Prueba OK"
                        MessageBox.Show(strRsp, strRdoTipo, MessageBoxButtons.OK, MessageBoxIcon.Information)

                        MainMDI.DoTrace(NIVEL_TRAZAS.INFO, strfTitulo & strRsp)


                    Else
                        strRdoTipo = "Prueba KO"

                        MessageBox.Show(strRsp, strRdoTipo, MessageBoxButtons.OK, MessageBoxIcon.Error)

                        MainMDI.DoTrace(NIVEL_TRAZAS.ERROR, strfTitulo & strRsp)
                    End If
                Catch ex As Exception
                    ' Covers malformed XML and errors from SetById. The return value stays False.
                    strError = "Excepción producida en " & vbCrLf & vbCrLf & m_URL_TestCnxRedsys & vbCrLf & vbCrLf & vbCrLf & ex.Message

                    MessageBox.Show(strError, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                    strError = strError & " --Ttaken=" & m_sTTakenCallWS.ElapsedMilliseconds.ToString & "   Excep completa: " & ex.ToString()
                    MainMDI.DoTrace(NIVEL_TRAZAS.INFO, strfTitulo & strError)
                End Try
            Else
                ' The full HttpResponseMessage, with headers, goes only to the log. The user sees
                ' just the code and its name.
                strError = "Problemas con la respuesta en " & vbCrLf & vbCrLf & m_URL_TestCnxRedsys & vbCrLf & vbCrLf & vbCrLf & "Código HTTP devuelto: " & CInt(m_HttpResponse.StatusCode) & " - '" & m_HttpResponse.StatusCode.ToString() & "' "

                MessageBox.Show(strError, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                strError = strError & "  --Traza Full HttpResponse: " & m_HttpResponse.ToString
                MainMDI.DoTrace(NIVEL_TRAZAS.INFO, strfTitulo & strError)
            End If
        End If

        Return bRdo


    End Function

#End Region

#Region "Servicio"
    ''' <summary>
    ''' Check-only mode: reports the status without starting or stopping.
    ''' </summary>
    Private Sub btnCheckSTSrv_Click(sender As Object, e As EventArgs) Handles btnCheckSTSrv.Click
        Me.Cursor = Cursors.WaitCursor
        StartStopService(False, True)
        Me.Cursor = Cursors.Default

    End Sub
    Private Sub btnArrancarSrv_Click(sender As Object, e As EventArgs) Handles btnArrancarSrv.Click
        If MessageBox.Show("¿Arrancar el servicio?", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Me.Cursor = Cursors.WaitCursor
            StartStopService(False, False)
            Me.Cursor = Cursors.Default
        End If


    End Sub
    Private Sub btnStopService_Click(sender As Object, e As EventArgs) Handles btnStopService.Click
        If MessageBox.Show("¿Detener el servicio?", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Me.Cursor = Cursors.WaitCursor
            StartStopService(True, False)
            Me.Cursor = Cursors.Default
        End If


    End Sub
    ''' <summary>
    ''' The flags choose the action: (False, True) only reports status, (True, False) stops, and
    ''' (False, False) starts. After a start or stop it shows the resulting status. Errors are shown
    ''' and logged here, never rethrown, so callers carry on regardless.
    ''' </summary>
    Public Sub StartStopService(bfWantStop As Boolean, bfSoloCheckST As Boolean)
        Dim strErrorBase = "StartStopService - WantStop: " & CStr(bfWantStop) & " - SoloCheckSt: " & CStr(bfSoloCheckST) & " - "
        Dim strNomService As String
        Dim ConfigLibSrvController As System.ServiceProcess.ServiceController = Nothing
        Try
            strNomService = configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.LIBRERIA_ALERTA_NOMBRE_SERVICIO_WINDOWS, False)

            ConfigLibSrvController = New System.ServiceProcess.ServiceController(strNomService)

            'Si el servicio no está instalado salta la excepción en el primer acceso.
            Try
                ' Reading Status is the installation test. For a service that does not exist, this
                ' first access throws.
                ConfigLibSrvController.Status.ToString()
            Catch excSrv As Exception
                MainMDI.DoTrace(NIVEL_TRAZAS.ERROR, strErrorBase & excSrv.ToString() & "--- Servicio no instalado")
                'Servicio no instalado.
                Dim str As String = ""
                If bfSoloCheckST Then
                    str = "Comprobando estado... "
                Else
                    If bfWantStop Then
                        str = "Deteniendo... "
                    Else
                        str = "Iniciando... "
                    End If
                End If
                ' For example, a start attempt gives "Iniciando... El servicio no está instalado.
                ' " as the prefix of the install confirmation.
                str = str & "El servicio no está instalado. "

                'Mensaje de error. Nos deja instalarlo. Tras instalar, no hemos podido hacer comprobar su estado porque ya estaba arrancado siempre. (Fichero de log mostraba hora arranque sin ser deteneido. y el servicio estaba funcionando - podia hacerse un net..)

                InstallDesinstall(str, True)
                ' Returns without reporting a status, because the installer is launched and not
                ' waited for.
                Exit Sub
            End Try

            If Not bfSoloCheckST Then
                ' Read only when a state change is wanted. A non-numeric setting throws and ends
                ' in the outer Catch.
                Dim timeoutEstadoServicio As TimeSpan = TimeSpan.FromSeconds(CInt(configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.SEGUNDOS_TIEMPO_MAXIMO_ESPERA_ESTADO_SERVICIO, True)))

                If bfWantStop Then
                    ' A service that is not Running, or refuses stop, is left as is, and only its
                    ' current status is reported.
                    If ConfigLibSrvController.Status = ServiceProcess.ServiceControllerStatus.Running AndAlso ConfigLibSrvController.CanStop Then
                        ConfigLibSrvController.Stop()
                        ' WaitForStatus throws when the state is not reached within the timeout.
                        ' The outer Catch shows that as an error.
                        ConfigLibSrvController.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped, timeoutEstadoServicio)
                    End If
                Else
                    ' Only a Stopped service is started. Any pending or paused state is left
                    ' unchanged and just reported.
                    If ConfigLibSrvController.Status = ServiceProcess.ServiceControllerStatus.Stopped Then
                        'Start the service if the current status is stopped.
                        ConfigLibSrvController.Start()
                        ConfigLibSrvController.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, timeoutEstadoServicio)
                    End If
                End If
            End If
            Dim strEstado As String = "Estado: '" & ConfigLibSrvController.Status.ToString() & "'."
            MessageBox.Show(strEstado, "Estado del servicio", MessageBoxButtons.OK, MessageBoxIcon.Information)

            MainMDI.DoTrace(NIVEL_TRAZAS.INFO, strErrorBase & strEstado & " - Estado del servicio")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Estado del servicio - ERROR ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            MainMDI.DoTrace(NIVEL_TRAZAS.ERROR, strErrorBase & ex.ToString())

        Finally
            ' Runs on every path, including the early Exit Sub for a missing service.
            If ConfigLibSrvController IsNot Nothing Then ConfigLibSrvController.Dispose()
        End Try
    End Sub
    Private Sub btnUninstallSrv_Click(sender As Object, e As EventArgs) Handles btnUninstallSrv.Click
        InstallDesinstall("", False)
    End Sub
    ''' <summary>
    ''' After a Yes, launches the configured installer or uninstaller in a visible window and
    ''' returns at once without waiting for it. strfExtraTxt is put in front of the confirmation
    ''' question.
    ''' </summary>
    Private Sub InstallDesinstall(strfExtraTxt As String, bfIsInstall As Boolean)
        Dim strNomAccion As String
        Dim strErrorBase As String
        Dim strFullNameFicheroAccion As String
        strNomAccion = If(bfIsInstall, "Instalar ", "Desinstalar ")
        strErrorBase = strNomAccion

        Me.Cursor = Cursors.WaitCursor
        Try
            If MessageBox.Show(strfExtraTxt & "¿" & strNomAccion & "el servicio?", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                ' Exit Sub inside the Try skips the cursor reset at the end of the method, so it
                ' is done here.
                Me.Cursor = Cursors.Default
                Exit Sub
            End If

            strFullNameFicheroAccion = If(bfIsInstall, configDefs.GetLibFileInstaladorFullName(), configDefs.GetLibFileDesinstaladorFullName())



            'preparamos el proceso
            Dim proStartInfo = New ProcessStartInfo(strFullNameFicheroAccion)
            proStartInfo.CreateNoWindow = False
            proStartInfo.WindowStyle = ProcessWindowStyle.Normal

            'lo ejecutamos
            Process.Start(proStartInfo)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            MainMDI.DoTrace(NIVEL_TRAZAS.ERROR, strErrorBase & ex.ToString())
        End Try
        Me.Cursor = Cursors.Default

    End Sub

    Private Sub btnOpenLogs_Click(sender As Object, e As EventArgs) Handles btnOpenLogs.Click
        Dim strErrorBase = "btnOpenLogs_Click"
        Me.Cursor = Cursors.WaitCursor
        Try
            ' The existence check gives a clear message instead of an exception from
            ' Process.Start.
            Dim strFullFicheroTrzServ As String = configDefs.GetLibFileLogFullName()
            If IO.File.Exists(strFullFicheroTrzServ) Then
                System.Diagnostics.Process.Start(strFullFicheroTrzServ)
            Else
                MessageBox.Show("No existe el fichero " & strFullFicheroTrzServ, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                MainMDI.DoTrace(NIVEL_TRAZAS.ERROR, strErrorBase & "No existe el fichero " & strFullFicheroTrzServ)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            MainMDI.DoTrace(NIVEL_TRAZAS.ERROR, strErrorBase & ex.ToString())
        End Try
        Me.Cursor = Cursors.Default
    End Sub
#End Region


#Region "ConfigCtlGen"
        ''' <summary>
        ''' Takes the text before the first ':' of txtPuertoCOM and removes every "COM", so
        ''' "COM3:9600" gives "3". Text without ':' is used whole, and empty text gives "".
        ''' </summary>
        Public Sub CogeComNumber()
            Dim varComPort As String
            Dim textPuertoCOM As String
            Dim delimiter() As String
            Dim varArray() As String
            textPuertoCOM = txtPuertoCOM.Text
            delimiter = New String(0) {":"}
            varArray = textPuertoCOM.Split(delimiter, StringSplitOptions.None)
            varComPort = varArray(0).Replace("COM", "")
            txtCom2Digits.Text = varComPort
        End Sub
        ''' <summary>
        ''' Rebuilds txtPuertoCOM from the digits only when they are present and numeric. Otherwise
        ''' NumericoObligat has already shown an error and returned focus, and txtPuertoCOM is kept.
        ''' </summary>
        Private Sub txtCom2Digits_Leave(sender As Object, e As EventArgs) Handles txtCom2Digits.Leave
            If Not NumericoObligat(txtCom2Digits) Then
            Else
                Dim myString As String
                myString = Trim(txtPuertoCOM.Text)
                Dim myString2 As String
                myString2 = txtCom2Digits.Text
                'cogemos el segundo valor del textPuerto (el : burbuja)
                Dim delimiter() As String
                Dim varArray() As String
                delimiter = New String(0) {":"}
                varArray = myString.Split(delimiter, StringSplitOptions.None)
                ' Only the text between the first and second ':' is kept. For example, 'COM3:9600'
                ' with digits '12' gives 'COM12:9600'. With no ':' in txtPuertoCOM it gives 'COM12:'.
                myString = "COM" + myString2 + ":" + If(varArray.Length > 1, varArray(1), "")
                txtPuertoCOM.Text = myString
            End If
        End Sub
        Private Sub txtTerminal_Leave(sender As Object, e As EventArgs) Handles txtTerminal.Leave
            NumericoObligat(txtTerminal)
        End Sub

        ''' <summary>
        ''' Checks first for a value, then whether it is numeric. Empty text gets the "missing
        ''' value" message rather than the numeric one. IsNumeric also accepts signs and decimals,
        ''' so "-1" or "1.5" pass. On failure, focus goes back to t.
        ''' </summary>
        Public Function NumericoObligat(ByRef t As TextBox) As Boolean
            Dim bRdo As Boolean

            If Not ValorGenObligat(t) Then
                bRdo = False
            Else

                If Not IsNumeric(Trim(t.Text)) Then
                    MessageBox.Show("Valor numérico obligatorio", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    t.Focus()
                    bRdo = False
                Else
                    bRdo = True
                End If
            End If

            Return bRdo
        End Function

        ''' <summary>
        ''' Treats text that is blank after Trim as missing. It shows the error, returns focus to t
        ''' and returns False.
        ''' </summary>
        Public Function ValorGenObligat(ByRef t As TextBox) As Boolean
            Dim bRdo As Boolean

            If Trim(t.Text) = "" Then
                MessageBox.Show("Falta valor obligatorio", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                t.Focus()
                bRdo = False
            Else
                bRdo = True
            End If

            Return bRdo

        End Function

        ''' <summary>
        ''' Checks the fields in a fixed order and stops at the first failure, so only one message
        ''' appears and focus lands on that field. The COM check uses txtCom2Digits, the digits box,
        ''' not txtPuertoCOM.
        ''' </summary>
        Public Function PMEstanOK() As Boolean

        If Not ValorGenObligat(txtComercio) Then
            Return False
        ElseIf Not ValorGenObligat(txtVersion) Then
            Return False
        ElseIf Not ValorGenObligat(txtClaveFirma) Then
            Return False
        ElseIf Not NumericoObligat(txtTerminal) Then
            Return False
        ElseIf Not NumericoObligat(txtCom2Digits) Then
            Return False
        Else
            Return True
        End If
    End Function
        ''' <summary>
        ''' Confirms, validates, writes five parameters, then restarts the service so it reads them.
        ''' The listen address and port are not written here.
        ''' </summary>
        Private Sub btnSavePMLib_Click(sender As Object, e As EventArgs) Handles btnSavePMLib.Click
            Dim strErrorbase = "btnSavePMLib - "
            If MessageBox.Show("¿Guardar parámetros y reinciar el servicio?", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                Try
                    ' Validation runs after the confirmation, so a failing field shows its message
                    ' after the user has said Yes.
                    If Not PMEstanOK() Then
                        Exit Sub
                    End If

                    configDefs.SaveLibPM(LIB_PM.CodComercio.ToString(), txtComercio.Text)
                    configDefs.SaveLibPM(LIB_PM.ClaveFirma.ToString(), txtClaveFirma.Text)
                    configDefs.SaveLibPM(LIB_PM.VersionProtocoloTpvPC.ToString(), txtVersion.Text)
                    configDefs.SaveLibPM(LIB_PM.Terminal.ToString(), txtTerminal.Text)
                    configDefs.SaveLibPM(LIB_PM.PuertoComunicaciones.ToString(), txtPuertoCOM.Text)
                    MessageBox.Show("Parámetros guardados correctamente.", "Guardar config", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    MainMDI.DoTrace(NIVEL_TRAZAS.INFO, strErrorbase & LIB_PM.CodComercio.ToString() & "->" & txtComercio.Text)
                    ' The signing key is masked in the log, while the other values are logged as
                    ' typed.
                    MainMDI.DoTrace(NIVEL_TRAZAS.INFO, strErrorbase & LIB_PM.ClaveFirma.ToString() & "->" & "****")
                    MainMDI.DoTrace(NIVEL_TRAZAS.INFO, strErrorbase & LIB_PM.VersionProtocoloTpvPC.ToString() & "->" & txtVersion.Text)
                    MainMDI.DoTrace(NIVEL_TRAZAS.INFO, strErrorbase & LIB_PM.Terminal.ToString() & "->" & txtTerminal.Text)
                    MainMDI.DoTrace(NIVEL_TRAZAS.INFO, strErrorbase & LIB_PM.PuertoComunicaciones.ToString() & "->" & txtPuertoCOM.Text)


                    'Parámetros guardados OK en el fichero. Ahora actuamos para que se recargue la configuración:
                    '1.- Paramos el servicio
                    Me.Cursor = Cursors.WaitCursor
                    ' StartStopService handles its own errors, so the start below runs even if the
                    ' stop fails. Each call shows its own status box, so the user sees two.
                    StartStopService(True, False)
                    Me.Cursor = Cursors.Default

                    '2.- Arracamos de nuevo el servicio
                    Me.Cursor = Cursors.WaitCursor
                    StartStopService(False, False)
                    Me.Cursor = Cursors.Default
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                    MainMDI.DoTrace(NIVEL_TRAZAS.ERROR, strErrorbase & ex.ToString())
                End Try

            End If


        End Sub
#End Region
    ''' <summary>
    ''' Shows the key in clear text while the box has focus. BeginInvoke defers the property change
    ''' until the current focus event has finished instead of changing it inside the event.
    ''' </summary>
    Private Sub txtClaveFirma_Enter(sender As Object, e As EventArgs) Handles txtClaveFirma.Enter
        On Error Resume Next
        txtClaveFirma.BeginInvoke(
            New MethodInvoker(Sub()
                                  txtClaveFirma.UseSystemPasswordChar = False

                              End Sub)
        )
    End Sub

    Private Sub txtClaveFirma_Leave(sender As Object, e As EventArgs) Handles txtClaveFirma.Leave
        On Error Resume Next

        ' An empty key keeps the box unmasked and gets focus back from ValorGenObligat. Masking is
        ' applied only when a value is present.
        If Not ValorGenObligat(txtClaveFirma) Then Exit Sub
        txtClaveFirma.BeginInvoke(
            New MethodInvoker(Sub()
                                  txtClaveFirma.UseSystemPasswordChar = True
                              End Sub)
        )

    End Sub
    Private Sub txtComercio_Leave(sender As Object, e As EventArgs) Handles txtComercio.Leave
        ValorGenObligat(txtComercio)
    End Sub
    ''' <summary>
    ''' Opens the proxy settings dialog modally, passing this form as its owner argument.
    ''' </summary>
    Private Sub btnConfigProxy_Click(sender As Object, e As EventArgs)
        Dim frmProxy As New frmCfgProxy(Me)
        frmProxy.ShowDialog()

    End Sub
    Private Sub txtVersion_Leave(sender As Object, e As EventArgs) Handles txtVersion.Leave
        ValorGenObligat(txtVersion)

    End Sub
End Class

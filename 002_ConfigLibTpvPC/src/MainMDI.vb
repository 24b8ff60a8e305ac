' Main window of the configuration tool. On first display it starts the shared configuration
' system and then the trace system, fixes the window size, and builds two tabs hosting frmCfgLib
' and frmCfgProxy. A menu item runs ConfigEditor.exe on this process's configuration file, hiding
' the window until the editor exits, and then refreshes appSettings. Unhandled exceptions are
' shown to the user and traced. The configuration and trace singletons are Shared, each created
' lazily under its own lock object, and tracing runs only while the TRAZAS_ACTIVAS setting is "1".
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports ConfigLibTpvPC.SistemaConfiguracion
Imports ConfigLibTpvPC.SistemaTrazas
Imports ConfigLibTpvPC.UsoGeneral
Imports System.Reflection

Public Class MainMDI
    Private Const TXT_FILTRO As String = "Archivos de texto (*.txt)|*.txt|Todos los archivos (*.*)|*.*"
    Shared m_objGlobalSyncLog As New Object
    ''' <summary>
    ''' Each lock object guards the lazy creation of its matching singleton, and the trace lock is
    ''' also passed to TrzGen.GenTrace with the trace system on every call.
    ''' </summary>
    Shared m_objGlobalSyncTrz As New Object
    Shared m_GlobalSisTrazas As SisTrazasGen = Nothing
    Shared m_objGlobalSyncCfg As New Object
    Shared m_GlobalSisConfig As SisConfigGen = Nothing
    ''' <summary>
    ''' Per-instance flag so that setup and tab creation in StartSistema run at most once for this
    ''' form.
    ''' </summary>
    Dim m_bSistemaStarted As Boolean = False

    Sub New()
        ' The handler is AppDomain-wide, registered before InitializeComponent, tied to this
        ' instance and never removed in this code.
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf MyGlobalUnhandledException
        InitializeComponent()

    End Sub


    Private Sub MyGlobalUnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        ' Keeps the handler itself from throwing, for example when ExceptionObject is not an
        ' Exception and CType fails.
        On Error Resume Next
        Dim strError As String = ""
        strError = "MyGlobalUnhandledException ->" &
            "Err.Number: " & Err.Number & "; " &
            "Err.Descrip: " & Err.Description & ";"

        If Not e Is Nothing Then
            strError &= " e.ExceptionObject.Message= " & CType(e.ExceptionObject, Exception).Message & ";"
        End If

        If Not sender Is Nothing Then
            strError &= " sender.ToString= " & sender.ToString & ";"
            strError &= " sender.GetType().ToString= " & sender.GetType().ToString & ";"
        End If


        ' The dialog gets the short text; the stack trace is appended afterwards, so only the
        ' trace log receives it.
        MessageBox.Show(strError, "Excepción", MessageBoxButtons.OK, MessageBoxIcon.Error)

        If Not e Is Nothing Then
            strError &= " ---  " & vbCrLf & CType(e.ExceptionObject, Exception).StackTrace & ";"
        End If

        DoTrace(SisTrazasGen.NIVEL_TRAZAS.ERROR, strError)

    End Sub
    Private Function ExecuteConfigUtil() As Boolean
        Dim strProgramPath As String = UG.GetAppPath() & "\" & "ConfigEditor.exe"
        Return ExecuteProgram(strProgramPath, True, Me)
    End Function
    ''' <summary>
    ''' Returns True only when the process started and was waited on to exit without an exception;
    ''' the exit code is not checked. When hideMe is set, f is shown again on every path.
    ''' </summary>
    Friend Function ExecuteProgram(ByVal sExe As String, ByVal hideMe As Boolean, ByVal f As Form) As Boolean
        Dim bRet As Boolean = False
        Dim procRunner As Process = Nothing
        Dim logLine As String = ""
        ' The child receives this process's own configuration file, so the editor changes the same
        ' file that SisConfigWebConfig reads and writes.
        Dim sConfigFile As String = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile

        Try
            procRunner = New Process()
            With procRunner.StartInfo()
                .FileName = sExe
                .WorkingDirectory = UG.GetAppPath
                ' The quotes keep a path with spaces as a single argument.
                .Arguments = """" & sConfigFile & """"
                ' Redirecting the standard streams requires UseShellExecute to be False.
                .UseShellExecute = False
                .RedirectStandardError = True
                .RedirectStandardOutput = True
                .CreateNoWindow = False

                logLine = "-FileName:" & .FileName & vbCrLf &
                    "-Argum:" & .Arguments & vbCrLf
            End With
            DoTrace(SisTrazasGen.NIVEL_TRAZAS.INFO, "Calling" & vbCrLf & logLine)

            If procRunner.Start Then
                If hideMe Then
                    f.Visible = False
                End If
                ' Pending window messages run before the wait, so the form hides and an open menu
                ' lets go of the pointer.
                Application.DoEvents()
                ' Standard error is drained in the background and standard output read to the end
                ' before waiting, so the child is not held up by a full pipe.
                procRunner.BeginErrorReadLine()
                procRunner.StandardOutput.ReadToEnd()
                procRunner.WaitForExit()
                bRet = True
            Else
                MessageBox.Show("Error arrancando aplicación " & sExe, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If


        Catch ex As Exception
            DoTrace(SisTrazasGen.NIVEL_TRAZAS.ERROR, ex.StackTrace)
            MessageBox.Show(ex.Message, "Excepción", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Cleanup runs after both success and failure, and errors from Close or Dispose are
        ' ignored.
        If Not procRunner Is Nothing Then
            Try
                procRunner.Close()
                procRunner.Dispose()
                procRunner = Nothing
            Catch ex As Exception

            End Try
        End If

        If hideMe Then
            f.Visible = True
        End If


        Return bRet


    End Function
    ''' <summary>
    ''' When tracing is disabled (the setting is "0", empty or anything but "1"), it returns True
    ''' without creating anything, so "off" counts as success. The outer check skips the lock once
    ''' the instance exists. The inner check stops two threads from each creating one. The first
    ''' creation writes a banner with the assembly version.
    ''' </summary>
    Private Function StartTrazas() As Boolean
        Dim strNumCfg As String = configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.TRAZAS_ACTIVAS, False)
        If strNumCfg <> "1" Then Return True

        If m_GlobalSisTrazas Is Nothing Then
            SyncLock (m_objGlobalSyncTrz)
                If m_GlobalSisTrazas Is Nothing Then
                    m_GlobalSisTrazas = New SisTrazasLog4Net()
                    TrzGen.GenTrace(SisTrazasGen.NIVEL_TRAZAS.INFO, "@***************" & Me.GetType().Assembly.GetName().Version.ToString() & "***************@", m_objGlobalSyncTrz, m_GlobalSisTrazas)
                End If
            End SyncLock
        End If


        ' The lock object is set at declaration, so with tracing on this comes down to whether the
        ' instance exists.
        Return ((Not m_GlobalSisTrazas Is Nothing) AndAlso (Not m_objGlobalSyncTrz Is Nothing))

    End Function
    ''' <summary>
    ''' If the constructor throws, the error is traced and the field stays Nothing, so a later call
    ''' tries again.
    ''' </summary>
    Private Function StartConfig() As Boolean

        If m_GlobalSisConfig Is Nothing Then
            SyncLock (m_objGlobalSyncCfg)
                If m_GlobalSisConfig Is Nothing Then
                    Try
                        m_GlobalSisConfig = New SisConfigWebConfig()
                    Catch ex As Exception
                        DoTrace(SisTrazasGen.NIVEL_TRAZAS.ERROR, "Excepción iniciando sistema de configuración [" & ex.Message & "]")
                    End Try
                End If
            End SyncLock
        End If
        Return ((Not m_GlobalSisConfig Is Nothing) AndAlso (Not m_objGlobalSyncCfg Is Nothing))
    End Function
    ''' <summary>
    ''' Both systems are always attempted, configuration first. A configuration failure makes the
    ''' result False whatever tracing returned.
    ''' </summary>
    Private Function InicializacionSistema() As Boolean
        Dim bOk As Boolean
        bOk = StartConfig()
        Dim bOkTraces As Boolean
        bOkTraces = StartTrazas()
        If Not bOk Then Return False

        Return bOkTraces
    End Function
    ''' <summary>
    ''' The setting is read on every call, so tracing follows the current value, and the trace
    ''' system is started lazily on first use. On Error Resume Next keeps tracing failures away from
    ''' callers.
    ''' </summary>
    Friend Sub DoTrace(ByVal wfLevel As SisTrazasGen.NIVEL_TRAZAS, ByRef strfTxt As String)
        On Error Resume Next
        Dim strSTr As String = ""
        Dim bHayTr As Boolean = False
        strSTr = configDefs.GetPM(configDefs.IDX_REQ_APP_SETTINGS.TRAZAS_ACTIVAS, False)
        If strSTr <> "1" Then Exit Sub

        If m_GlobalSisTrazas Is Nothing Then
            bHayTr = StartTrazas()
            If Not bHayTr Then Exit Sub
        End If

        TrzGen.GenTrace(wfLevel, strfTxt, m_objGlobalSyncTrz, m_GlobalSisTrazas)

    End Sub
    Private Sub CreatePestanyas()

        Dim frmCfg As New frmCfgLib
        Dim tabPageCfg As New TabPage
        AddPage(tabPageCfg)
        tabPageCfg.Controls.Add(frmCfg)
        ShowF(frmCfg)

        ' The proxy form is given the configuration form instance.
        Dim frmCfgPx As New frmCfgProxy(frmCfg)
        Dim tpPx As New TabPage
        AddPage(tpPx)
        tpPx.Controls.Add(frmCfgPx)
        ShowF(frmCfgPx)

        tabPageCfg.ForeColor = Color.DarkBlue
        tpPx.ForeColor = tabPageCfg.ForeColor

        ' AddPage selects each tab as it is added, so the first tab has to be selected again here.
        TabControlOperaciones.SelectedTab = tabPageCfg
    End Sub


    Delegate Sub ShowFCB(ByVal frm As Form)
    ''' <summary>
    ''' From a non-UI thread the call is re-sent to the UI thread through Invoke; a Nothing form is
    ''' ignored.
    ''' </summary>
    Sub ShowF(ByVal frm As Form)
        On Error Resume Next
        If InvokeRequired Then
            Dim d As New ShowFCB(AddressOf ShowF)
            Invoke(d, New Object() {frm})
        Else
            If Not IsNothing(frm) Then
                frm.Show()
            End If
        End If
    End Sub
    Delegate Sub AddPageCB(ByVal tp As TabPage)
    ''' <summary>
    ''' Marshals to the UI thread like ShowF, then adds, shows and selects the page; Nothing is
    ''' ignored.
    ''' </summary>
    Public Sub AddPage(ByVal tp As TabPage)

        If InvokeRequired Then
            Dim d As New AddPageCB(AddressOf AddPage)
            Invoke(d, New Object() {tp})
        Else
            If IsNothing(tp) Then
                Exit Sub
            End If
            With TabControlOperaciones
                .Visible = True
                .TabPages.Add(tp)
                .SelectTab(tp)
            End With
        End If

    End Sub

    Private Sub ExitToolsStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        If MessageBox.Show("¿Abandonar la aplicación?", "Salir", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Close()
            Return
        End If
    End Sub

    Private Sub MainMDI_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        StartSistema()
    End Sub

    ''' <summary>
    ''' Layout stays suspended while configuration, tracing and tabs are set up, and resumes once at
    ''' the end.
    ''' </summary>
    Private Sub StartSistema()
        If Not m_bSistemaStarted Then
            m_bSistemaStarted = True
            SuspendLayout()
            WindowState = FormWindowState.Normal
            InicializacionSistema()
            ' Minimum and maximum are both the current size, so the window cannot be resized; at
            ' 800 by 600 both become 800 by 600.
            MinimumSize = New Size(Width, Height)
            MaximumSize = MinimumSize
            CreatePestanyas()
            ResumeLayout()
        End If

    End Sub

    Private Sub MainMDI_Load(sender As Object, e As EventArgs) Handles Me.Load
    End Sub

    Private Sub ConfiguraciónToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConfiguraciónToolStripMenuItem.Click
        ' The cached appSettings section is refreshed only after the editor has run and exited.
        If ExecuteConfigUtil() Then
            SisConfigWebConfig.RefrescaMiWebConfig()
        End If
    End Sub

    Private Sub AcercaMenuItem_Click(sender As Object, e As EventArgs) Handles AcercaMenuItem.Click
        Dim myAboutBox As New AboutBox()
        myAboutBox.ShowDialog()
        ' ShowDialog does not dispose the form, so it is disposed here.
        myAboutBox.Dispose()

    End Sub

    Private Sub TabControlOperaciones_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControlOperaciones.SelectedIndexChanged

    End Sub
End Class

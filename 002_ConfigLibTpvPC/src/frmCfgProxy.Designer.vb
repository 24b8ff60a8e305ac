<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmCfgProxy
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.btnProxyFicheroLimpiar = New System.Windows.Forms.Button()
        Me.btnProxyManualLimpiar = New System.Windows.Forms.Button()
        Me.btnProxyAutoScript = New System.Windows.Forms.Button()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtProxyURLFichero = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtProxyExcepciones = New System.Windows.Forms.TextBox()
        Me.txtProxyPort = New System.Windows.Forms.TextBox()
        Me.txtProxyIP = New System.Windows.Forms.TextBox()
        Me.btnProxyInfo = New System.Windows.Forms.Button()
        Me.btnProxyManual = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.btnProxySin = New System.Windows.Forms.Button()
        Me.btnClearYSaveCreden = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.btnInstallSrvCredenciales = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtCredenSrvPassw = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtCredenSrvUser = New System.Windows.Forms.TextBox()
        Me.btnCheckRedsys = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnProxyFicheroLimpiar
        '
        Me.btnProxyFicheroLimpiar.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnProxyFicheroLimpiar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnProxyFicheroLimpiar.Location = New System.Drawing.Point(397, 87)
        Me.btnProxyFicheroLimpiar.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnProxyFicheroLimpiar.Name = "btnProxyFicheroLimpiar"
        Me.btnProxyFicheroLimpiar.Size = New System.Drawing.Size(273, 30)
        Me.btnProxyFicheroLimpiar.TabIndex = 2
        Me.btnProxyFicheroLimpiar.Text = "Limpiar parámetros Fichero"
        Me.btnProxyFicheroLimpiar.UseVisualStyleBackColor = False
        '
        'btnProxyManualLimpiar
        '
        Me.btnProxyManualLimpiar.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnProxyManualLimpiar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnProxyManualLimpiar.Location = New System.Drawing.Point(397, 87)
        Me.btnProxyManualLimpiar.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnProxyManualLimpiar.Name = "btnProxyManualLimpiar"
        Me.btnProxyManualLimpiar.Size = New System.Drawing.Size(273, 30)
        Me.btnProxyManualLimpiar.TabIndex = 4
        Me.btnProxyManualLimpiar.Text = "Limpiar parámetros Manual"
        Me.btnProxyManualLimpiar.UseVisualStyleBackColor = False
        '
        'btnProxyAutoScript
        '
        Me.btnProxyAutoScript.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnProxyAutoScript.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnProxyAutoScript.Location = New System.Drawing.Point(115, 87)
        Me.btnProxyAutoScript.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnProxyAutoScript.Name = "btnProxyAutoScript"
        Me.btnProxyAutoScript.Size = New System.Drawing.Size(273, 30)
        Me.btnProxyAutoScript.TabIndex = 1
        Me.btnProxyAutoScript.Text = "Establecer PROXY Fichero "
        Me.btnProxyAutoScript.UseVisualStyleBackColor = False
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(356, 21)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(87, 17)
        Me.Label14.TabIndex = 103
        Me.Label14.Text = "URL Fichero"
        '
        'txtProxyURLFichero
        '
        Me.txtProxyURLFichero.BackColor = System.Drawing.Color.White
        Me.txtProxyURLFichero.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProxyURLFichero.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProxyURLFichero.Location = New System.Drawing.Point(275, 41)
        Me.txtProxyURLFichero.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtProxyURLFichero.Name = "txtProxyURLFichero"
        Me.txtProxyURLFichero.Size = New System.Drawing.Size(250, 28)
        Me.txtProxyURLFichero.TabIndex = 0
        Me.txtProxyURLFichero.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtProxyURLFichero.WordWrap = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(477, 23)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(87, 17)
        Me.Label13.TabIndex = 101
        Me.Label13.Text = "Excepciones"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(324, 23)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(50, 17)
        Me.Label10.TabIndex = 100
        Me.Label10.Text = "Puerto"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(223, 23)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(20, 17)
        Me.Label8.TabIndex = 99
        Me.Label8.Text = "IP"
        '
        'txtProxyExcepciones
        '
        Me.txtProxyExcepciones.BackColor = System.Drawing.Color.White
        Me.txtProxyExcepciones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProxyExcepciones.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProxyExcepciones.Location = New System.Drawing.Point(397, 44)
        Me.txtProxyExcepciones.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtProxyExcepciones.Name = "txtProxyExcepciones"
        Me.txtProxyExcepciones.Size = New System.Drawing.Size(250, 28)
        Me.txtProxyExcepciones.TabIndex = 2
        Me.txtProxyExcepciones.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtProxyExcepciones.WordWrap = False
        '
        'txtProxyPort
        '
        Me.txtProxyPort.BackColor = System.Drawing.Color.White
        Me.txtProxyPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProxyPort.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProxyPort.Location = New System.Drawing.Point(317, 44)
        Me.txtProxyPort.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtProxyPort.Name = "txtProxyPort"
        Me.txtProxyPort.Size = New System.Drawing.Size(69, 28)
        Me.txtProxyPort.TabIndex = 1
        Me.txtProxyPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtProxyPort.WordWrap = False
        '
        'txtProxyIP
        '
        Me.txtProxyIP.BackColor = System.Drawing.Color.White
        Me.txtProxyIP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtProxyIP.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProxyIP.Location = New System.Drawing.Point(153, 44)
        Me.txtProxyIP.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtProxyIP.Name = "txtProxyIP"
        Me.txtProxyIP.Size = New System.Drawing.Size(155, 28)
        Me.txtProxyIP.TabIndex = 0
        Me.txtProxyIP.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtProxyIP.WordWrap = False
        '
        'btnProxyInfo
        '
        Me.btnProxyInfo.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnProxyInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnProxyInfo.Location = New System.Drawing.Point(35, 598)
        Me.btnProxyInfo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnProxyInfo.Name = "btnProxyInfo"
        Me.btnProxyInfo.Size = New System.Drawing.Size(341, 52)
        Me.btnProxyInfo.TabIndex = 7
        Me.btnProxyInfo.Text = "Info opción PROXY establecida"
        Me.btnProxyInfo.UseVisualStyleBackColor = False
        '
        'btnProxyManual
        '
        Me.btnProxyManual.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnProxyManual.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnProxyManual.Location = New System.Drawing.Point(115, 87)
        Me.btnProxyManual.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnProxyManual.Name = "btnProxyManual"
        Me.btnProxyManual.Size = New System.Drawing.Size(273, 30)
        Me.btnProxyManual.TabIndex = 3
        Me.btnProxyManual.Text = "Establecer PROXY Manual"
        Me.btnProxyManual.UseVisualStyleBackColor = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.8!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(253, 192)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(301, 24)
        Me.Label11.TabIndex = 107
        Me.Label11.Text = "PROXY Configuración OPCIONES"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.GroupBox1.Controls.Add(Me.txtProxyExcepciones)
        Me.GroupBox1.Controls.Add(Me.btnProxyManualLimpiar)
        Me.GroupBox1.Controls.Add(Me.btnProxyManual)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.txtProxyIP)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.txtProxyPort)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(12, 223)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupBox1.Size = New System.Drawing.Size(800, 130)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "A) Usar Proxy MANUAL. Parámetros"
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.GroupBox2.Controls.Add(Me.btnProxyFicheroLimpiar)
        Me.GroupBox2.Controls.Add(Me.txtProxyURLFichero)
        Me.GroupBox2.Controls.Add(Me.btnProxyAutoScript)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(12, 367)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupBox2.Size = New System.Drawing.Size(800, 130)
        Me.GroupBox2.TabIndex = 5
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "B) Usar PROXY desde Fichero. Parámetros"
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.GroupBox3.Controls.Add(Me.btnProxySin)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(12, 511)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupBox3.Size = New System.Drawing.Size(800, 63)
        Me.GroupBox3.TabIndex = 6
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "C) Sin PROXY"
        '
        'btnProxySin
        '
        Me.btnProxySin.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnProxySin.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnProxySin.Location = New System.Drawing.Point(264, 18)
        Me.btnProxySin.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnProxySin.Name = "btnProxySin"
        Me.btnProxySin.Size = New System.Drawing.Size(273, 30)
        Me.btnProxySin.TabIndex = 0
        Me.btnProxySin.Text = "Establecer Sin PROXY"
        Me.btnProxySin.UseVisualStyleBackColor = False
        '
        'btnClearYSaveCreden
        '
        Me.btnClearYSaveCreden.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnClearYSaveCreden.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearYSaveCreden.Location = New System.Drawing.Point(404, 143)
        Me.btnClearYSaveCreden.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnClearYSaveCreden.Name = "btnClearYSaveCreden"
        Me.btnClearYSaveCreden.Size = New System.Drawing.Size(273, 30)
        Me.btnClearYSaveCreden.TabIndex = 3
        Me.btnClearYSaveCreden.Text = "Limpiar credenciales"
        Me.btnClearYSaveCreden.UseVisualStyleBackColor = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.8!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(333, 7)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(146, 24)
        Me.Label7.TabIndex = 134
        Me.Label7.Text = "Usuario Servicio"
        '
        'btnInstallSrvCredenciales
        '
        Me.btnInstallSrvCredenciales.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnInstallSrvCredenciales.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnInstallSrvCredenciales.Location = New System.Drawing.Point(121, 143)
        Me.btnInstallSrvCredenciales.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnInstallSrvCredenciales.Name = "btnInstallSrvCredenciales"
        Me.btnInstallSrvCredenciales.Size = New System.Drawing.Size(273, 30)
        Me.btnInstallSrvCredenciales.TabIndex = 2
        Me.btnInstallSrvCredenciales.Text = "Cambiar usuario"
        Me.btnInstallSrvCredenciales.UseVisualStyleBackColor = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(255, 105)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(75, 18)
        Me.Label9.TabIndex = 133
        Me.Label9.Text = "Password"
        '
        'txtCredenSrvPassw
        '
        Me.txtCredenSrvPassw.BackColor = System.Drawing.Color.White
        Me.txtCredenSrvPassw.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCredenSrvPassw.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCredenSrvPassw.Location = New System.Drawing.Point(364, 101)
        Me.txtCredenSrvPassw.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtCredenSrvPassw.Name = "txtCredenSrvPassw"
        Me.txtCredenSrvPassw.Size = New System.Drawing.Size(183, 28)
        Me.txtCredenSrvPassw.TabIndex = 1
        Me.txtCredenSrvPassw.UseSystemPasswordChar = True
        Me.txtCredenSrvPassw.WordWrap = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(255, 52)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(60, 18)
        Me.Label6.TabIndex = 132
        Me.Label6.Text = "Usuario"
        '
        'txtCredenSrvUser
        '
        Me.txtCredenSrvUser.BackColor = System.Drawing.Color.White
        Me.txtCredenSrvUser.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCredenSrvUser.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCredenSrvUser.Location = New System.Drawing.Point(364, 47)
        Me.txtCredenSrvUser.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtCredenSrvUser.Name = "txtCredenSrvUser"
        Me.txtCredenSrvUser.Size = New System.Drawing.Size(183, 28)
        Me.txtCredenSrvUser.TabIndex = 0
        Me.txtCredenSrvUser.WordWrap = False
        '
        'btnCheckRedsys
        '
        Me.btnCheckRedsys.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.btnCheckRedsys.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCheckRedsys.Location = New System.Drawing.Point(428, 598)
        Me.btnCheckRedsys.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnCheckRedsys.Name = "btnCheckRedsys"
        Me.btnCheckRedsys.Size = New System.Drawing.Size(341, 52)
        Me.btnCheckRedsys.TabIndex = 135
        Me.btnCheckRedsys.Text = "Comprobar Conexión Redsýs"
        Me.btnCheckRedsys.UseVisualStyleBackColor = False
        '
        'frmCfgProxy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(234, Byte), Integer), CType(CType(234, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(797, 757)
        Me.Controls.Add(Me.btnCheckRedsys)
        Me.Controls.Add(Me.btnClearYSaveCreden)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.btnInstallSrvCredenciales)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txtCredenSrvPassw)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtCredenSrvUser)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.btnProxyInfo)
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmCfgProxy"
        Me.Text = "Usuario/Conexiones"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnProxyFicheroLimpiar As Button
    Friend WithEvents btnProxyManualLimpiar As Button
    Friend WithEvents btnProxyAutoScript As Button
    Friend WithEvents Label14 As Label
    Friend WithEvents txtProxyURLFichero As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents txtProxyExcepciones As TextBox
    Friend WithEvents txtProxyPort As TextBox
    Friend WithEvents txtProxyIP As TextBox
    Friend WithEvents btnProxyInfo As Button
    Friend WithEvents btnProxyManual As Button
    Friend WithEvents Label11 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents btnProxySin As Button
    Friend WithEvents btnClearYSaveCreden As Button
    Friend WithEvents Label7 As Label
    Friend WithEvents btnInstallSrvCredenciales As Button
    Friend WithEvents Label9 As Label
    Friend WithEvents txtCredenSrvPassw As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents txtCredenSrvUser As TextBox
    Friend WithEvents btnCheckRedsys As Button
End Class

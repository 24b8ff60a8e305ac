<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCfgLib
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCfgLib))
        Me.btnSavePMLib = New System.Windows.Forms.Button()
        Me.txtPuertoCOM = New System.Windows.Forms.TextBox()
        Me.txtV = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.btnUninstallSrv = New System.Windows.Forms.Button()
        Me.btnOpenLogs = New System.Windows.Forms.Button()
        Me.btnArrancarSrv = New System.Windows.Forms.Button()
        Me.btnStopService = New System.Windows.Forms.Button()
        Me.btnCheckSTSrv = New System.Windows.Forms.Button()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtPortListen = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtDirListen = New System.Windows.Forms.TextBox()
        Me.btnCheckVerifone = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtTerminal = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtCom2Digits = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtVersion = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtClaveFirma = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtComercio = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'btnSavePMLib
        '
        Me.btnSavePMLib.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnSavePMLib.Font = New System.Drawing.Font("Calibri", 10.2!)
        Me.btnSavePMLib.Location = New System.Drawing.Point(283, 271)
        Me.btnSavePMLib.Name = "btnSavePMLib"
        Me.btnSavePMLib.Size = New System.Drawing.Size(230, 42)
        Me.btnSavePMLib.TabIndex = 5
        Me.btnSavePMLib.Text = "Guardar"
        Me.btnSavePMLib.UseVisualStyleBackColor = False
        '
        'txtPuertoCOM
        '
        Me.txtPuertoCOM.BackColor = System.Drawing.Color.WhiteSmoke
        Me.txtPuertoCOM.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPuertoCOM.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPuertoCOM.Location = New System.Drawing.Point(610, 12)
        Me.txtPuertoCOM.Name = "txtPuertoCOM"
        Me.txtPuertoCOM.Size = New System.Drawing.Size(175, 28)
        Me.txtPuertoCOM.TabIndex = 67
        Me.txtPuertoCOM.TabStop = False
        Me.txtPuertoCOM.Visible = False
        Me.txtPuertoCOM.WordWrap = False
        '
        'txtV
        '
        Me.txtV.BackColor = System.Drawing.SystemColors.Info
        Me.txtV.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtV.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtV.Location = New System.Drawing.Point(14, 615)
        Me.txtV.Multiline = True
        Me.txtV.Name = "txtV"
        Me.txtV.ReadOnly = True
        Me.txtV.Size = New System.Drawing.Size(467, 75)
        Me.txtV.TabIndex = 66
        Me.txtV.TabStop = False
        Me.txtV.Text = "V1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "V2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "V3" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "V4"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.8!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(21, 385)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(199, 24)
        Me.Label12.TabIndex = 65
        Me.Label12.Text = "Servicio Configuración"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.8!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(230, 20)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(194, 24)
        Me.Label11.TabIndex = 150
        Me.Label11.Text = "Redsýs Configuración"
        '
        'btnUninstallSrv
        '
        Me.btnUninstallSrv.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnUninstallSrv.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUninstallSrv.Location = New System.Drawing.Point(528, 533)
        Me.btnUninstallSrv.Name = "btnUninstallSrv"
        Me.btnUninstallSrv.Size = New System.Drawing.Size(212, 42)
        Me.btnUninstallSrv.TabIndex = 14
        Me.btnUninstallSrv.Text = "Desinstalar Servicio"
        Me.btnUninstallSrv.UseVisualStyleBackColor = False
        '
        'btnOpenLogs
        '
        Me.btnOpenLogs.BackColor = System.Drawing.Color.Lavender
        Me.btnOpenLogs.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOpenLogs.Location = New System.Drawing.Point(261, 533)
        Me.btnOpenLogs.Name = "btnOpenLogs"
        Me.btnOpenLogs.Size = New System.Drawing.Size(196, 42)
        Me.btnOpenLogs.TabIndex = 11
        Me.btnOpenLogs.Text = "Abrir Logs"
        Me.btnOpenLogs.UseVisualStyleBackColor = False
        '
        'btnArrancarSrv
        '
        Me.btnArrancarSrv.BackColor = System.Drawing.Color.LightSteelBlue
        Me.btnArrancarSrv.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnArrancarSrv.Location = New System.Drawing.Point(528, 403)
        Me.btnArrancarSrv.Name = "btnArrancarSrv"
        Me.btnArrancarSrv.Size = New System.Drawing.Size(212, 42)
        Me.btnArrancarSrv.TabIndex = 12
        Me.btnArrancarSrv.Text = "Arrancar Servicio"
        Me.btnArrancarSrv.UseVisualStyleBackColor = False
        '
        'btnStopService
        '
        Me.btnStopService.BackColor = System.Drawing.Color.LightSteelBlue
        Me.btnStopService.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStopService.Location = New System.Drawing.Point(528, 468)
        Me.btnStopService.Name = "btnStopService"
        Me.btnStopService.Size = New System.Drawing.Size(212, 42)
        Me.btnStopService.TabIndex = 13
        Me.btnStopService.Text = "Detener Servicio"
        Me.btnStopService.UseVisualStyleBackColor = False
        '
        'btnCheckSTSrv
        '
        Me.btnCheckSTSrv.BackColor = System.Drawing.Color.Lavender
        Me.btnCheckSTSrv.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCheckSTSrv.Location = New System.Drawing.Point(25, 533)
        Me.btnCheckSTSrv.Name = "btnCheckSTSrv"
        Me.btnCheckSTSrv.Size = New System.Drawing.Size(196, 42)
        Me.btnCheckSTSrv.TabIndex = 10
        Me.btnCheckSTSrv.Text = "Comprobar Estado"
        Me.btnCheckSTSrv.UseVisualStyleBackColor = False
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.BackColor = System.Drawing.Color.Transparent
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(27, 482)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(114, 18)
        Me.Label17.TabIndex = 62
        Me.Label17.Text = "Puerto Escucha"
        '
        'txtPortListen
        '
        Me.txtPortListen.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPortListen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPortListen.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPortListen.Location = New System.Drawing.Point(174, 480)
        Me.txtPortListen.Name = "txtPortListen"
        Me.txtPortListen.ReadOnly = True
        Me.txtPortListen.Size = New System.Drawing.Size(184, 28)
        Me.txtPortListen.TabIndex = 9
        Me.txtPortListen.TabStop = False
        Me.txtPortListen.WordWrap = False
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.BackColor = System.Drawing.Color.Transparent
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(27, 426)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(133, 18)
        Me.Label18.TabIndex = 60
        Me.Label18.Text = "Dirección Escucha"
        '
        'txtDirListen
        '
        Me.txtDirListen.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtDirListen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDirListen.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDirListen.Location = New System.Drawing.Point(174, 424)
        Me.txtDirListen.Name = "txtDirListen"
        Me.txtDirListen.ReadOnly = True
        Me.txtDirListen.Size = New System.Drawing.Size(184, 28)
        Me.txtDirListen.TabIndex = 8
        Me.txtDirListen.TabStop = False
        Me.txtDirListen.WordWrap = False
        '
        'btnCheckVerifone
        '
        Me.btnCheckVerifone.BackColor = System.Drawing.Color.PowderBlue
        Me.btnCheckVerifone.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCheckVerifone.Location = New System.Drawing.Point(283, 329)
        Me.btnCheckVerifone.Name = "btnCheckVerifone"
        Me.btnCheckVerifone.Size = New System.Drawing.Size(230, 42)
        Me.btnCheckVerifone.TabIndex = 6
        Me.btnCheckVerifone.Text = "Comprobar Datáfono"
        Me.btnCheckVerifone.UseVisualStyleBackColor = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(236, 237)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(44, 18)
        Me.Label5.TabIndex = 53
        Me.Label5.Text = "COM"
        '
        'txtTerminal
        '
        Me.txtTerminal.BackColor = System.Drawing.Color.White
        Me.txtTerminal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTerminal.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTerminal.Location = New System.Drawing.Point(383, 189)
        Me.txtTerminal.Name = "txtTerminal"
        Me.txtTerminal.Size = New System.Drawing.Size(184, 28)
        Me.txtTerminal.TabIndex = 3
        Me.txtTerminal.WordWrap = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(236, 193)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(65, 18)
        Me.Label4.TabIndex = 51
        Me.Label4.Text = "Terminal"
        '
        'txtCom2Digits
        '
        Me.txtCom2Digits.BackColor = System.Drawing.Color.White
        Me.txtCom2Digits.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCom2Digits.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCom2Digits.Location = New System.Drawing.Point(383, 233)
        Me.txtCom2Digits.MaxLength = 2
        Me.txtCom2Digits.Name = "txtCom2Digits"
        Me.txtCom2Digits.Size = New System.Drawing.Size(184, 28)
        Me.txtCom2Digits.TabIndex = 4
        Me.txtCom2Digits.WordWrap = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(236, 149)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 18)
        Me.Label3.TabIndex = 49
        Me.Label3.Text = "Versión"
        '
        'txtVersion
        '
        Me.txtVersion.BackColor = System.Drawing.Color.White
        Me.txtVersion.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtVersion.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVersion.Location = New System.Drawing.Point(383, 145)
        Me.txtVersion.Name = "txtVersion"
        Me.txtVersion.Size = New System.Drawing.Size(184, 28)
        Me.txtVersion.TabIndex = 2
        Me.txtVersion.WordWrap = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(236, 105)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(87, 18)
        Me.Label2.TabIndex = 47
        Me.Label2.Text = "Clave Firma"
        '
        'txtClaveFirma
        '
        Me.txtClaveFirma.BackColor = System.Drawing.Color.White
        Me.txtClaveFirma.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtClaveFirma.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtClaveFirma.Location = New System.Drawing.Point(383, 101)
        Me.txtClaveFirma.Name = "txtClaveFirma"
        Me.txtClaveFirma.Size = New System.Drawing.Size(184, 28)
        Me.txtClaveFirma.TabIndex = 1
        Me.txtClaveFirma.UseSystemPasswordChar = True
        Me.txtClaveFirma.WordWrap = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(236, 61)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 18)
        Me.Label1.TabIndex = 43
        Me.Label1.Text = "Comercio"
        '
        'txtComercio
        '
        Me.txtComercio.BackColor = System.Drawing.Color.White
        Me.txtComercio.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtComercio.Font = New System.Drawing.Font("Calibri", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtComercio.Location = New System.Drawing.Point(383, 56)
        Me.txtComercio.Name = "txtComercio"
        Me.txtComercio.Size = New System.Drawing.Size(184, 28)
        Me.txtComercio.TabIndex = 0
        Me.txtComercio.WordWrap = False
        '
        'frmCfgLib
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(797, 699)
        Me.Controls.Add(Me.btnSavePMLib)
        Me.Controls.Add(Me.txtPuertoCOM)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.btnUninstallSrv)
        Me.Controls.Add(Me.btnOpenLogs)
        Me.Controls.Add(Me.btnArrancarSrv)
        Me.Controls.Add(Me.btnStopService)
        Me.Controls.Add(Me.btnCheckSTSrv)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.txtPortListen)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.txtDirListen)
        Me.Controls.Add(Me.btnCheckVerifone)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtTerminal)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtCom2Digits)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtVersion)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtClaveFirma)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtComercio)
        Me.Controls.Add(Me.txtV)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.Name = "frmCfgLib"
        Me.Text = "Parámetros"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnSavePMLib As System.Windows.Forms.Button
    Friend WithEvents txtPuertoCOM As System.Windows.Forms.TextBox
    Friend WithEvents txtV As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents btnUninstallSrv As System.Windows.Forms.Button
    Friend WithEvents btnOpenLogs As System.Windows.Forms.Button
    Friend WithEvents btnArrancarSrv As System.Windows.Forms.Button
    Friend WithEvents btnStopService As System.Windows.Forms.Button
    Friend WithEvents btnCheckSTSrv As System.Windows.Forms.Button
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtPortListen As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtDirListen As System.Windows.Forms.TextBox
    Friend WithEvents btnCheckVerifone As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtTerminal As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtCom2Digits As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtVersion As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtClaveFirma As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtComercio As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class

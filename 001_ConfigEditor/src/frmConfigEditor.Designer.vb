Partial Class frmConfigEditor
#Region "Designer code"

    Private btnLoad As System.Windows.Forms.Button
    Private openFileDialog1 As System.Windows.Forms.OpenFileDialog
    Private components As System.ComponentModel.Container = Nothing
    Private WithEvents btnExpandir As System.Windows.Forms.Button
    Private WithEvents btnContraer As System.Windows.Forms.Button
    Private WithEvents groupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents lblTitle As System.Windows.Forms.Label
    Private WithEvents txtConfigurationFile As System.Windows.Forms.TextBox
    'Soporte filtro mínimo sobre las propiedades a mostrar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtBoxFilter As System.Windows.Forms.TextBox
    Private WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Private WithEvents ctlGridPropiedades As System.Windows.Forms.PropertyGrid
    Private WithEvents btnRecargar As System.Windows.Forms.Button
    Private WithEvents btnSave As System.Windows.Forms.Button
    Private WithEvents btnClose As System.Windows.Forms.Button

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfigEditor))
        Me.btnLoad = New System.Windows.Forms.Button()
        Me.openFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.btnExpandir = New System.Windows.Forms.Button()
        Me.btnContraer = New System.Windows.Forms.Button()
        Me.groupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.txtConfigurationFile = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtBoxFilter = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.ctlGridPropiedades = New System.Windows.Forms.PropertyGrid()
        Me.btnRecargar = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.groupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnLoad
        '
        Me.btnLoad.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLoad.Location = New System.Drawing.Point(663, 52)
        Me.btnLoad.Name = "btnLoad"
        Me.btnLoad.Size = New System.Drawing.Size(24, 20)
        Me.btnLoad.TabIndex = 17
        Me.btnLoad.Text = "..."
        Me.btnLoad.Visible = False
        '
        'btnExpandir
        '
        Me.btnExpandir.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExpandir.Location = New System.Drawing.Point(19, 63)
        Me.btnExpandir.Name = "btnExpandir"
        Me.btnExpandir.Size = New System.Drawing.Size(60, 20)
        Me.btnExpandir.TabIndex = 19
        Me.btnExpandir.Text = "Expandir"
        '
        'btnContraer
        '
        Me.btnContraer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnContraer.Location = New System.Drawing.Point(705, 63)
        Me.btnContraer.Name = "btnContraer"
        Me.btnContraer.Size = New System.Drawing.Size(60, 20)
        Me.btnContraer.TabIndex = 20
        Me.btnContraer.Text = "Contraer"
        '
        'groupBox1
        '
        Me.groupBox1.BackColor = System.Drawing.Color.White
        Me.groupBox1.Controls.Add(Me.lblTitle)
        Me.groupBox1.Controls.Add(Me.txtConfigurationFile)
        Me.groupBox1.Location = New System.Drawing.Point(6, 0)
        Me.groupBox1.Name = "groupBox1"
        Me.groupBox1.Size = New System.Drawing.Size(772, 53)
        Me.groupBox1.TabIndex = 23
        Me.groupBox1.TabStop = False
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(21, 14)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(201, 20)
        Me.lblTitle.TabIndex = 20
        Me.lblTitle.Text = "Fichero de configuración ->"
        '
        'txtConfigurationFile
        '
        Me.txtConfigurationFile.BackColor = System.Drawing.Color.White
        Me.txtConfigurationFile.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtConfigurationFile.Font = New System.Drawing.Font("Constantia", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtConfigurationFile.Location = New System.Drawing.Point(231, 15)
        Me.txtConfigurationFile.Name = "txtConfigurationFile"
        Me.txtConfigurationFile.ReadOnly = True
        Me.txtConfigurationFile.Size = New System.Drawing.Size(533, 18)
        Me.txtConfigurationFile.TabIndex = 19
        Me.txtConfigurationFile.Text = "ejemplo"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(290, 63)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 13)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "Filtrar"
        '
        'txtBoxFilter
        '
        Me.txtBoxFilter.Location = New System.Drawing.Point(328, 59)
        Me.txtBoxFilter.Name = "txtBoxFilter"
        Me.txtBoxFilter.Size = New System.Drawing.Size(127, 20)
        Me.txtBoxFilter.TabIndex = 24
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.BackColor = System.Drawing.Color.White
        Me.GroupBox2.Controls.Add(Me.btnClose)
        Me.GroupBox2.Controls.Add(Me.ctlGridPropiedades)
        Me.GroupBox2.Controls.Add(Me.btnRecargar)
        Me.GroupBox2.Controls.Add(Me.btnSave)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 85)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(772, 474)
        Me.GroupBox2.TabIndex = 26
        Me.GroupBox2.TabStop = False
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnClose.Location = New System.Drawing.Point(485, 440)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(120, 24)
        Me.btnClose.TabIndex = 6
        Me.btnClose.Text = "&Cerrar"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'ctlGridPropiedades
        '
        Me.ctlGridPropiedades.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ctlGridPropiedades.LineColor = System.Drawing.Color.Lavender
        Me.ctlGridPropiedades.Location = New System.Drawing.Point(13, 17)
        Me.ctlGridPropiedades.Name = "ctlGridPropiedades"
        Me.ctlGridPropiedades.PropertySort = System.Windows.Forms.PropertySort.Categorized
        Me.ctlGridPropiedades.Size = New System.Drawing.Size(746, 415)
        Me.ctlGridPropiedades.TabIndex = 3
        Me.ctlGridPropiedades.ToolbarVisible = False
        '
        'btnRecargar
        '
        Me.btnRecargar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRecargar.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnRecargar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRecargar.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnRecargar.Location = New System.Drawing.Point(326, 442)
        Me.btnRecargar.Name = "btnRecargar"
        Me.btnRecargar.Size = New System.Drawing.Size(120, 24)
        Me.btnRecargar.TabIndex = 5
        Me.btnRecargar.Text = "&Recargar"
        Me.btnRecargar.UseVisualStyleBackColor = False
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.Location = New System.Drawing.Point(167, 443)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(120, 24)
        Me.btnSave.TabIndex = 4
        Me.btnSave.Text = "&Guardar"
        Me.btnSave.UseVisualStyleBackColor = False
        '
        'frmConfigEditor
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtBoxFilter)
        Me.Controls.Add(Me.groupBox1)
        Me.Controls.Add(Me.btnContraer)
        Me.Controls.Add(Me.btnExpandir)
        Me.Controls.Add(Me.btnLoad)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmConfigEditor"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuración"
        Me.groupBox1.ResumeLayout(False)
        Me.groupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

End Class

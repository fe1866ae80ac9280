<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFacturaElectronica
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblRegistros = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.lblTipo = New System.Windows.Forms.Label()
        Me.txtNumero = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtTipo = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkDiferente = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Cbproceso = New System.Windows.Forms.ComboBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ChkPendiente = New System.Windows.Forms.CheckBox()
        Me.BtnCargar = New System.Windows.Forms.Button()
        Me.ChkReeVarios = New System.Windows.Forms.CheckBox()
        Me.BtnReenviar = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CboEstado = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DtpFechaSup = New System.Windows.Forms.DateTimePicker()
        Me.Label81 = New System.Windows.Forms.Label()
        Me.DtpFechaInf = New System.Windows.Forms.DateTimePicker()
        Me.DgvEnviado = New System.Windows.Forms.DataGridView()
        Me.DgvEnvColSel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DgvEnviColReenvi = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.DgvEnviColDet = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.DgvEnviado, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Silver
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.lblRegistros)
        Me.Panel1.Controls.Add(Me.Label19)
        Me.Panel1.Controls.Add(Me.lblTipo)
        Me.Panel1.Controls.Add(Me.txtNumero)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.txtTipo)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.chkDiferente)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Cbproceso)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.CboEstado)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.DtpFechaSup)
        Me.Panel1.Controls.Add(Me.Label81)
        Me.Panel1.Controls.Add(Me.DtpFechaInf)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1393, 217)
        Me.Panel1.TabIndex = 1
        '
        'lblRegistros
        '
        Me.lblRegistros.BackColor = System.Drawing.Color.Transparent
        Me.lblRegistros.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRegistros.ForeColor = System.Drawing.Color.Black
        Me.lblRegistros.Location = New System.Drawing.Point(1025, 176)
        Me.lblRegistros.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblRegistros.Name = "lblRegistros"
        Me.lblRegistros.Size = New System.Drawing.Size(81, 18)
        Me.lblRegistros.TabIndex = 1108
        Me.lblRegistros.Text = "0"
        Me.lblRegistros.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(944, 177)
        Me.Label19.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(81, 18)
        Me.Label19.TabIndex = 1107
        Me.Label19.Text = "Registros"
        '
        'lblTipo
        '
        Me.lblTipo.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblTipo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTipo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTipo.ForeColor = System.Drawing.Color.Black
        Me.lblTipo.Location = New System.Drawing.Point(336, 144)
        Me.lblTipo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTipo.Name = "lblTipo"
        Me.lblTipo.Size = New System.Drawing.Size(320, 23)
        Me.lblTipo.TabIndex = 1111
        Me.lblTipo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtNumero
        '
        Me.txtNumero.Location = New System.Drawing.Point(267, 174)
        Me.txtNumero.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtNumero.Name = "txtNumero"
        Me.txtNumero.Size = New System.Drawing.Size(67, 22)
        Me.txtNumero.TabIndex = 1110
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(204, 177)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(58, 17)
        Me.Label4.TabIndex = 1109
        Me.Label4.Text = "Número"
        '
        'txtTipo
        '
        Me.txtTipo.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtTipo.Location = New System.Drawing.Point(267, 145)
        Me.txtTipo.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtTipo.Name = "txtTipo"
        Me.txtTipo.Size = New System.Drawing.Size(67, 22)
        Me.txtTipo.TabIndex = 1108
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(185, 149)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(75, 17)
        Me.Label3.TabIndex = 1107
        Me.Label3.Text = "Tipo Inicial"
        '
        'chkDiferente
        '
        Me.chkDiferente.AutoSize = True
        Me.chkDiferente.Location = New System.Drawing.Point(465, 63)
        Me.chkDiferente.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkDiferente.Name = "chkDiferente"
        Me.chkDiferente.Size = New System.Drawing.Size(88, 21)
        Me.chkDiferente.TabIndex = 1106
        Me.chkDiferente.Text = "Diferente"
        Me.chkDiferente.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(200, 33)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 16)
        Me.Label5.TabIndex = 72
        Me.Label5.Text = "Proceso"
        '
        'Cbproceso
        '
        Me.Cbproceso.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Cbproceso.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cbproceso.FormattingEnabled = True
        Me.Cbproceso.Items.AddRange(New Object() {"Ventas", "Documento Soporte"})
        Me.Cbproceso.Location = New System.Drawing.Point(267, 28)
        Me.Cbproceso.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Cbproceso.Name = "Cbproceso"
        Me.Cbproceso.Size = New System.Drawing.Size(388, 24)
        Me.Cbproceso.TabIndex = 71
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.SteelBlue
        Me.GroupBox1.Controls.Add(Me.ChkPendiente)
        Me.GroupBox1.Controls.Add(Me.BtnCargar)
        Me.GroupBox1.Controls.Add(Me.ChkReeVarios)
        Me.GroupBox1.Controls.Add(Me.BtnReenviar)
        Me.GroupBox1.Location = New System.Drawing.Point(664, 28)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.GroupBox1.Size = New System.Drawing.Size(448, 143)
        Me.GroupBox1.TabIndex = 70
        Me.GroupBox1.TabStop = False
        '
        'ChkPendiente
        '
        Me.ChkPendiente.AutoSize = True
        Me.ChkPendiente.ForeColor = System.Drawing.Color.Blue
        Me.ChkPendiente.Location = New System.Drawing.Point(45, 66)
        Me.ChkPendiente.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ChkPendiente.Name = "ChkPendiente"
        Me.ChkPendiente.Size = New System.Drawing.Size(94, 21)
        Me.ChkPendiente.TabIndex = 1109
        Me.ChkPendiente.Text = "Pendiente"
        Me.ChkPendiente.UseVisualStyleBackColor = True
        '
        'BtnCargar
        '
        Me.BtnCargar.Location = New System.Drawing.Point(243, 15)
        Me.BtnCargar.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BtnCargar.Name = "BtnCargar"
        Me.BtnCargar.Size = New System.Drawing.Size(167, 55)
        Me.BtnCargar.TabIndex = 0
        Me.BtnCargar.Text = "Cargar"
        Me.BtnCargar.UseVisualStyleBackColor = True
        '
        'ChkReeVarios
        '
        Me.ChkReeVarios.AutoSize = True
        Me.ChkReeVarios.ForeColor = System.Drawing.Color.Blue
        Me.ChkReeVarios.Location = New System.Drawing.Point(45, 37)
        Me.ChkReeVarios.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ChkReeVarios.Name = "ChkReeVarios"
        Me.ChkReeVarios.Size = New System.Drawing.Size(146, 21)
        Me.ChkReeVarios.TabIndex = 62
        Me.ChkReeVarios.Text = "Reenviar Múltiples"
        Me.ChkReeVarios.UseVisualStyleBackColor = True
        '
        'BtnReenviar
        '
        Me.BtnReenviar.Location = New System.Drawing.Point(243, 74)
        Me.BtnReenviar.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BtnReenviar.Name = "BtnReenviar"
        Me.BtnReenviar.Size = New System.Drawing.Size(167, 55)
        Me.BtnReenviar.TabIndex = 63
        Me.BtnReenviar.Text = "Reenviar"
        Me.BtnReenviar.UseVisualStyleBackColor = True
        Me.BtnReenviar.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(209, 65)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 16)
        Me.Label2.TabIndex = 61
        Me.Label2.Text = "Estado"
        '
        'CboEstado
        '
        Me.CboEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboEstado.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboEstado.FormattingEnabled = True
        Me.CboEstado.Location = New System.Drawing.Point(267, 60)
        Me.CboEstado.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.CboEstado.Name = "CboEstado"
        Me.CboEstado.Size = New System.Drawing.Size(193, 24)
        Me.CboEstado.TabIndex = 60
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(191, 122)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 16)
        Me.Label1.TabIndex = 41
        Me.Label1.Text = "Fecha Fin"
        '
        'DtpFechaSup
        '
        Me.DtpFechaSup.Checked = False
        Me.DtpFechaSup.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DtpFechaSup.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DtpFechaSup.Location = New System.Drawing.Point(267, 118)
        Me.DtpFechaSup.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DtpFechaSup.Name = "DtpFechaSup"
        Me.DtpFechaSup.RightToLeftLayout = True
        Me.DtpFechaSup.ShowCheckBox = True
        Me.DtpFechaSup.Size = New System.Drawing.Size(167, 23)
        Me.DtpFechaSup.TabIndex = 40
        '
        'Label81
        '
        Me.Label81.AutoSize = True
        Me.Label81.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label81.Location = New System.Drawing.Point(177, 95)
        Me.Label81.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label81.Name = "Label81"
        Me.Label81.Size = New System.Drawing.Size(84, 16)
        Me.Label81.TabIndex = 39
        Me.Label81.Text = "Fecha Inicio"
        '
        'DtpFechaInf
        '
        Me.DtpFechaInf.Checked = False
        Me.DtpFechaInf.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DtpFechaInf.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DtpFechaInf.Location = New System.Drawing.Point(267, 91)
        Me.DtpFechaInf.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DtpFechaInf.Name = "DtpFechaInf"
        Me.DtpFechaInf.RightToLeftLayout = True
        Me.DtpFechaInf.ShowCheckBox = True
        Me.DtpFechaInf.Size = New System.Drawing.Size(167, 23)
        Me.DtpFechaInf.TabIndex = 38
        '
        'DgvEnviado
        '
        Me.DgvEnviado.AllowUserToAddRows = False
        Me.DgvEnviado.AllowUserToDeleteRows = False
        Me.DgvEnviado.AllowUserToResizeRows = False
        Me.DgvEnviado.BackgroundColor = System.Drawing.Color.LightGray
        Me.DgvEnviado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DgvEnviado.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvEnviado.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DgvEnvColSel, Me.DgvEnviColReenvi, Me.DgvEnviColDet})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.Black
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DgvEnviado.DefaultCellStyle = DataGridViewCellStyle1
        Me.DgvEnviado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DgvEnviado.Location = New System.Drawing.Point(0, 217)
        Me.DgvEnviado.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DgvEnviado.MultiSelect = False
        Me.DgvEnviado.Name = "DgvEnviado"
        Me.DgvEnviado.ReadOnly = True
        Me.DgvEnviado.RowHeadersVisible = False
        Me.DgvEnviado.RowHeadersWidth = 51
        Me.DgvEnviado.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DgvEnviado.Size = New System.Drawing.Size(1393, 297)
        Me.DgvEnviado.TabIndex = 2
        '
        'DgvEnvColSel
        '
        Me.DgvEnvColSel.HeaderText = "Sel"
        Me.DgvEnvColSel.MinimumWidth = 6
        Me.DgvEnvColSel.Name = "DgvEnvColSel"
        Me.DgvEnvColSel.ReadOnly = True
        Me.DgvEnvColSel.Visible = False
        Me.DgvEnvColSel.Width = 125
        '
        'DgvEnviColReenvi
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.DgvEnviColReenvi.DefaultCellStyle = DataGridViewCellStyle2
        Me.DgvEnviColReenvi.HeaderText = "Reenviar"
        Me.DgvEnviColReenvi.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.DgvEnviColReenvi.MinimumWidth = 6
        Me.DgvEnviColReenvi.Name = "DgvEnviColReenvi"
        Me.DgvEnviColReenvi.ReadOnly = True
        Me.DgvEnviColReenvi.Text = "Reenviar"
        Me.DgvEnviColReenvi.UseColumnTextForLinkValue = True
        Me.DgvEnviColReenvi.VisitedLinkColor = System.Drawing.Color.Blue
        Me.DgvEnviColReenvi.Width = 125
        '
        'DgvEnviColDet
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.DgvEnviColDet.DefaultCellStyle = DataGridViewCellStyle3
        Me.DgvEnviColDet.HeaderText = "Detalle"
        Me.DgvEnviColDet.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.DgvEnviColDet.MinimumWidth = 6
        Me.DgvEnviColDet.Name = "DgvEnviColDet"
        Me.DgvEnviColDet.ReadOnly = True
        Me.DgvEnviColDet.Text = "Detalle"
        Me.DgvEnviColDet.UseColumnTextForLinkValue = True
        Me.DgvEnviColDet.VisitedLinkColor = System.Drawing.Color.Blue
        Me.DgvEnviColDet.Width = 125
        '
        'frmFacturaElectronica
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1393, 514)
        Me.Controls.Add(Me.DgvEnviado)
        Me.Controls.Add(Me.Panel1)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "frmFacturaElectronica"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmFacturaElectronica"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.DgvEnviado, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents lblRegistros As Label
    Friend WithEvents chkDiferente As CheckBox
    Friend WithEvents Label19 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Cbproceso As ComboBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents BtnCargar As Button
    Friend WithEvents ChkReeVarios As CheckBox
    Friend WithEvents BtnReenviar As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents CboEstado As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents DtpFechaSup As DateTimePicker
    Friend WithEvents Label81 As Label
    Friend WithEvents DtpFechaInf As DateTimePicker
    Friend WithEvents DgvEnviado As DataGridView
    Friend WithEvents DgvEnvColSel As DataGridViewCheckBoxColumn
    Friend WithEvents DgvEnviColReenvi As DataGridViewLinkColumn
    Friend WithEvents DgvEnviColDet As DataGridViewLinkColumn
    Friend WithEvents ChkPendiente As CheckBox
    Friend WithEvents lblTipo As Label
    Friend WithEvents txtNumero As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txtTipo As TextBox
    Friend WithEvents Label3 As Label
End Class

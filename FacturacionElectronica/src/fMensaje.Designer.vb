<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class fMensaje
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fMensaje))
        Me.Txtmensaje = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Btaceptar = New System.Windows.Forms.Button()
        Me.Btcopiar = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Txtmensaje
        '
        Me.Txtmensaje.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Txtmensaje.BackColor = System.Drawing.Color.Silver
        Me.Txtmensaje.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Txtmensaje.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txtmensaje.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Txtmensaje.Location = New System.Drawing.Point(149, 15)
        Me.Txtmensaje.Multiline = True
        Me.Txtmensaje.Name = "Txtmensaje"
        Me.Txtmensaje.ReadOnly = True
        Me.Txtmensaje.Size = New System.Drawing.Size(386, 273)
        Me.Txtmensaje.TabIndex = 2
        '
        'PictureBox1
        '
        Me.PictureBox1.ErrorImage = Nothing
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(126, 134)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'Btaceptar
        '
        Me.Btaceptar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btaceptar.Location = New System.Drawing.Point(14, 263)
        Me.Btaceptar.Name = "Btaceptar"
        Me.Btaceptar.Size = New System.Drawing.Size(110, 30)
        Me.Btaceptar.TabIndex = 1
        Me.Btaceptar.Text = "Aceptar"
        Me.Btaceptar.UseVisualStyleBackColor = True
        '
        'Btcopiar
        '
        Me.Btcopiar.Image = CType(resources.GetObject("Btcopiar.Image"), System.Drawing.Image)
        Me.Btcopiar.Location = New System.Drawing.Point(97, 230)
        Me.Btcopiar.Name = "Btcopiar"
        Me.Btcopiar.Size = New System.Drawing.Size(27, 27)
        Me.Btcopiar.TabIndex = 26
        Me.Btcopiar.UseVisualStyleBackColor = True
        Me.Btcopiar.Visible = False
        '
        'fMensaje
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Silver
        Me.ClientSize = New System.Drawing.Size(543, 295)
        Me.Controls.Add(Me.Btcopiar)
        Me.Controls.Add(Me.Btaceptar)
        Me.Controls.Add(Me.Txtmensaje)
        Me.Controls.Add(Me.PictureBox1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fMensaje"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mensaje"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents Txtmensaje As TextBox
    Friend WithEvents Btaceptar As Button
    Friend WithEvents Btcopiar As Button
End Class

Partial Class MainClass
	Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

    Friend WithEvents buttonAceptar As Button
    Friend WithEvents txtDescripcion As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents buttonCancel As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents txtPrecio As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtCantidad As TextBox
    Friend WithEvents buttonPlus As Button
    Friend WithEvents buttonLess As Button
    Friend WithEvents buttonDelete As Button
    Private components As System.ComponentModel.IContainer
    Private Sub InitializeComponent()
        Me.buttonAceptar = New System.Windows.Forms.Button()
        Me.txtDescripcion = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtPrecio = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtCantidad = New System.Windows.Forms.TextBox()
        Me.buttonPlus = New System.Windows.Forms.Button()
        Me.buttonLess = New System.Windows.Forms.Button()
        Me.buttonDelete = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'buttonAceptar
        '
        Me.buttonAceptar.Location = New System.Drawing.Point(16, 249)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.Size = New System.Drawing.Size(192, 77)
        Me.buttonAceptar.TabIndex = 5
        Me.buttonAceptar.Text = "&Aceptar"
        Me.buttonAceptar.UseVisualStyleBackColor = True
        '
        'txtDescripcion
        '
        Me.txtDescripcion.Location = New System.Drawing.Point(141, 22)
        Me.txtDescripcion.Multiline = True
        Me.txtDescripcion.Name = "txtDescripcion"
        Me.txtDescripcion.Size = New System.Drawing.Size(491, 80)
        Me.txtDescripcion.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 22)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Producto"
        '
        'buttonCancel
        '
        Me.buttonCancel.Location = New System.Drawing.Point(214, 249)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(192, 77)
        Me.buttonCancel.TabIndex = 6
        Me.buttonCancel.Text = "&Cancelar"
        Me.buttonCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 113)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 22)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Precio $"
        '
        'txtPrecio
        '
        Me.txtPrecio.Location = New System.Drawing.Point(141, 110)
        Me.txtPrecio.Multiline = True
        Me.txtPrecio.Name = "txtPrecio"
        Me.txtPrecio.Size = New System.Drawing.Size(491, 33)
        Me.txtPrecio.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 164)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 22)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Cantidad"
        '
        'txtCantidad
        '
        Me.txtCantidad.Location = New System.Drawing.Point(141, 161)
        Me.txtCantidad.Multiline = True
        Me.txtCantidad.Name = "txtCantidad"
        Me.txtCantidad.Size = New System.Drawing.Size(273, 33)
        Me.txtCantidad.TabIndex = 0
        '
        'buttonPlus
        '
        Me.buttonPlus.Location = New System.Drawing.Point(420, 160)
        Me.buttonPlus.Name = "buttonPlus"
        Me.buttonPlus.Size = New System.Drawing.Size(103, 63)
        Me.buttonPlus.TabIndex = 3
        Me.buttonPlus.Text = "&Aumentar"
        Me.buttonPlus.UseVisualStyleBackColor = True
        '
        'buttonLess
        '
        Me.buttonLess.Location = New System.Drawing.Point(529, 160)
        Me.buttonLess.Name = "buttonLess"
        Me.buttonLess.Size = New System.Drawing.Size(103, 63)
        Me.buttonLess.TabIndex = 4
        Me.buttonLess.Text = "&Disminuir"
        Me.buttonLess.UseVisualStyleBackColor = True
        '
        'buttonDelete
        '
        Me.buttonDelete.Location = New System.Drawing.Point(434, 249)
        Me.buttonDelete.Name = "buttonDelete"
        Me.buttonDelete.Size = New System.Drawing.Size(198, 77)
        Me.buttonDelete.TabIndex = 7
        Me.buttonDelete.Text = "&Eliminar"
        Me.buttonDelete.UseVisualStyleBackColor = True
        '
        'Form5
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 22.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(654, 341)
        Me.Controls.Add(Me.buttonDelete)
        Me.Controls.Add(Me.buttonLess)
        Me.Controls.Add(Me.buttonPlus)
        Me.Controls.Add(Me.txtDescripcion)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtPrecio)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.buttonAceptar)
        Me.Controls.Add(Me.txtCantidad)
        Me.Controls.Add(Me.Label2)
        Me.Font = New System.Drawing.Font("Arial Black", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
        Me.Name = "Form5"
        Me.Text = "Form5"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainClass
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtBoton = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtNombre = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtDescripcion = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtCantidad = New System.Windows.Forms.TextBox()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.buttonAceptar = New System.Windows.Forms.Button()
        Me.buttonSalvar = New System.Windows.Forms.Button()
        Me.buttonCancelar = New System.Windows.Forms.Button()
        Me.buttonAgregarProducto = New System.Windows.Forms.Button()
        Me.buttonEliminar = New System.Windows.Forms.Button()
        Me.buttonModificar = New System.Windows.Forms.Button()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(27, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 27)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Botón"
        '
        'txtBoton
        '
        Me.txtBoton.Location = New System.Drawing.Point(238, 25)
        Me.txtBoton.Name = "txtBoton"
        Me.txtBoton.Size = New System.Drawing.Size(332, 33)
        Me.txtBoton.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(27, 70)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(199, 27)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Nombre del grupo"
        '
        'txtNombre
        '
        Me.txtNombre.Location = New System.Drawing.Point(238, 64)
        Me.txtNombre.Name = "txtNombre"
        Me.txtNombre.Size = New System.Drawing.Size(332, 33)
        Me.txtNombre.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(27, 109)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(137, 27)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Descripción"
        '
        'txtDescripcion
        '
        Me.txtDescripcion.Location = New System.Drawing.Point(238, 103)
        Me.txtDescripcion.Name = "txtDescripcion"
        Me.txtDescripcion.Size = New System.Drawing.Size(719, 33)
        Me.txtDescripcion.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(27, 148)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(106, 27)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Cantidad"
        '
        'txtCantidad
        '
        Me.txtCantidad.Location = New System.Drawing.Point(238, 142)
        Me.txtCantidad.Name = "txtCantidad"
        Me.txtCantidad.Size = New System.Drawing.Size(332, 33)
        Me.txtCantidad.TabIndex = 7
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(13, 193)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowTemplate.Height = 24
        Me.DataGridView1.Size = New System.Drawing.Size(774, 252)
        Me.DataGridView1.TabIndex = 8
        '
        'buttonAceptar
        '
        Me.buttonAceptar.Location = New System.Drawing.Point(13, 463)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.Size = New System.Drawing.Size(260, 82)
        Me.buttonAceptar.TabIndex = 9
        Me.buttonAceptar.Text = "Aceptar"
        Me.buttonAceptar.UseVisualStyleBackColor = True
        '
        'buttonSalvar
        '
        Me.buttonSalvar.Location = New System.Drawing.Point(280, 463)
        Me.buttonSalvar.Name = "buttonSalvar"
        Me.buttonSalvar.Size = New System.Drawing.Size(260, 82)
        Me.buttonSalvar.TabIndex = 9
        Me.buttonSalvar.Text = "Salvar"
        Me.buttonSalvar.UseVisualStyleBackColor = True
        '
        'buttonCancelar
        '
        Me.buttonCancelar.Location = New System.Drawing.Point(590, 463)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.Size = New System.Drawing.Size(260, 82)
        Me.buttonCancelar.TabIndex = 10
        Me.buttonCancelar.Text = "Cancelar"
        Me.buttonCancelar.UseVisualStyleBackColor = True
        '
        'buttonAgregarProducto
        '
        Me.buttonAgregarProducto.Location = New System.Drawing.Point(793, 193)
        Me.buttonAgregarProducto.Name = "buttonAgregarProducto"
        Me.buttonAgregarProducto.Size = New System.Drawing.Size(164, 71)
        Me.buttonAgregarProducto.TabIndex = 11
        Me.buttonAgregarProducto.Text = "Agregar artículo"
        Me.buttonAgregarProducto.UseVisualStyleBackColor = True
        '
        'buttonEliminar
        '
        Me.buttonEliminar.Location = New System.Drawing.Point(793, 343)
        Me.buttonEliminar.Name = "buttonEliminar"
        Me.buttonEliminar.Size = New System.Drawing.Size(164, 76)
        Me.buttonEliminar.TabIndex = 12
        Me.buttonEliminar.Text = "Eliminar artículo"
        Me.buttonEliminar.UseVisualStyleBackColor = True
        '
        'buttonModificar
        '
        Me.buttonModificar.Location = New System.Drawing.Point(793, 270)
        Me.buttonModificar.Name = "buttonModificar"
        Me.buttonModificar.Size = New System.Drawing.Size(164, 67)
        Me.buttonModificar.TabIndex = 13
        Me.buttonModificar.Text = "Modificar artículo"
        Me.buttonModificar.UseVisualStyleBackColor = True
        '
        'frmOpcionesDetalle
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(12.0!, 26.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(974, 557)
        Me.Controls.Add(Me.buttonModificar)
        Me.Controls.Add(Me.buttonEliminar)
        Me.Controls.Add(Me.buttonAgregarProducto)
        Me.Controls.Add(Me.buttonCancelar)
        Me.Controls.Add(Me.buttonAceptar)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.txtCantidad)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtDescripcion)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtNombre)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtBoton)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.buttonSalvar)
        Me.Font = New System.Drawing.Font("Arial Black", 10.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "frmOpcionesDetalle"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Detalle Opciones"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtBoton As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtNombre As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtDescripcion As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtCantidad As System.Windows.Forms.TextBox
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents buttonAceptar As System.Windows.Forms.Button
    Friend WithEvents buttonSalvar As System.Windows.Forms.Button
    Friend WithEvents buttonCancelar As System.Windows.Forms.Button
    Friend WithEvents buttonAgregarProducto As System.Windows.Forms.Button
    Friend WithEvents buttonEliminar As System.Windows.Forms.Button
    Friend WithEvents buttonModificar As System.Windows.Forms.Button

End Class

Imports System.Windows.Forms

''' <summary>002: the editor of a touch button's option group and its article lines.</summary>
Public Class Part002Tests
    Inherits Ventanas
    Implements IDisposable

    Private ReadOnly cs As String = NuevaBase()

    Public Sub New()
        ServidorWeb()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CierraTodo()
    End Sub

    <Fact>
    Public Sub WithoutParametersANewGroupIsInsertedThenUpdated()
        ' With no parameters, the process opens in add mode with the button code 2016-BWEA, and
        ' articles stay disabled until the group is saved.
        Dim proceso = Arranca("002_part", cs)
        Dim f = Ventana("002_part")
        Assert.Equal("Agregando opción", Consulta(f, Function() f.Text))
        Assert.Equal("2016-BWEA", Texto(f, "txtBoton"))
        Assert.False(Consulta(f, Function() Busca(f, "buttonAgregarProducto").Enabled))
        Escribe(f, "txtNombre", "Extras")
        Escribe(f, "txtCantidad", "2")
        Escribe(f, "txtDescripcion", "Para la hamburguesa")
        ' Saving inserts the group, confirms with a message box, and enables adding articles.
        Pulsa(f, "buttonSalvar")
        Assert.Equal("Datos salvados", Responde("OK"))
        Assert.True(Consulta(f, Function() Busca(f, "buttonAgregarProducto").Enabled))
        Escribe(f, "txtNombre", "Extras grandes")
        ' Aceptar saves the renamed group and closes, and the process answers "".
        Pulsa(f, "buttonAceptar")
        Assert.Equal("", proceso.Result)
        ' Single fails unless there is exactly one row, so the second save updated the first row
        ' instead of inserting another.
        Dim grupo = Tabla(cs, "SELECT * FROM touchopciones").Rows.Cast(Of DataRow)().Single()
        ' unidaddenegocio is BAR even though no parameter gave it.
        Assert.Equal({"BAR", "2016-BWEA", "Extras grandes", "2", "Para la hamburguesa"},
                     {grupo("unidaddenegocio"), grupo("boton"), grupo("nombreGrupo"), grupo("cantidad").ToString(), grupo("descripcion")})
    End Sub

    <Fact>
    Public Sub AnExistingGroupIsLoadedWithItsLinesAndALineIsDeleted()
        ' Inserta answers the new group's id. That id links the detail lines and leads the
        ' parameter string id,unit,button.
        Dim id = Inserta(cs, "touchopciones", "unidaddenegocio", "BAR", "boton", "HAMBURGUESA", "nombreGrupo", "Extras", "cantidad", 2, "descripcion", "d")
        For Each articulo In {"Q1", "T1"}
            Inserta(cs, "touchopcionesdetalle", "id_opcion", CInt(id), "articulo", articulo, "cantidad", 1D, "precio", 5D, "observaciones", articulo)
        Next
        Dim proceso = Arranca("002_part", cs, id & ",BAR,HAMBURGUESA")
        Dim f = Ventana("002_part")
        ' The caption joins the button from the parameters with the loaded group's name.
        Assert.Equal("Botón: HAMBURGUESA Extras", Consulta(f, Function() f.Text))
        Dim grid = Function() CType(Busca(f, "DataGridView1"), DataGridView)
        Assert.Equal(2, Consulta(f, Function() grid().Rows.Count))
        ' The lambda answers Nothing only so that Consulta can carry a selection change that has
        ' no result.
        Consulta(f, Function()
                   grid().ClearSelection()
                   grid().Rows(0).Selected = True
                   Return Nothing
               End Function)
        Pulsa(f, "buttonEliminar")
        ' Deleting asks for confirmation. After "Yes", the grid and the table both keep only T1.
        Responde("Yes")
        Assert.Equal(1, Consulta(f, Function() grid().Rows.Count))
        Assert.Equal("T1", Tabla(cs, "SELECT articulo FROM touchopcionesdetalle").Rows(0)(0))
        Pulsa(f, "buttonCancelar")
        Assert.Equal("", proceso.Result)
    End Sub

    <Fact>
    Public Sub AGroupTheDatabaseRefusesIsShownAsAnErrorAndNeitherEnablesArticlesNorCloses()
        ' cantidad is an int column: SQL Server refuses "dos" for it, and so does this check.
        Dim sql As New SQLServerTools
        sql.SetConnection(cs)
        ' touchopciones is rebuilt with an int cantidad and a CHECK, so saving the text "dos" must
        ' fail.
        Assert.Equal("Ok.", sql.SQLExec("DROP TABLE touchopciones"))
        Assert.Equal("Ok.", sql.SQLExec("CREATE TABLE touchopciones (id int IDENTITY(1,1) PRIMARY KEY, unidaddenegocio nvarchar(50), boton nvarchar(50), " &
                                        "nombreGrupo nvarchar(100), cantidad int CHECK (cantidad = CAST(cantidad AS int)), descripcion nvarchar(200))"))
        Dim proceso = Arranca("002_part", cs)
        Dim f = Ventana("002_part")
        Escribe(f, "txtNombre", "Extras")
        Escribe(f, "txtCantidad", "dos")
        Pulsa(f, "buttonSalvar")
        Assert.StartsWith("Error al salvar", Responde("OK"))
        ' A refused save shows an error and leaves articles disabled.
        Assert.False(Consulta(f, Function() Busca(f, "buttonAgregarProducto").Enabled))
        Pulsa(f, "buttonAceptar")
        ' Aceptar tries the same save and keeps the form open when it fails.
        Assert.StartsWith("Error al salvar", Responde("OK"))
        Escribe(f, "txtCantidad", "2")
        ' With a valid quantity, Aceptar saves and closes, and the group is stored.
        Pulsa(f, "buttonAceptar")
        Assert.Equal("", proceso.Result)
        Assert.Equal("Extras", Tabla(cs, "SELECT nombreGrupo FROM touchopciones").Rows(0)(0))
    End Sub
End Class

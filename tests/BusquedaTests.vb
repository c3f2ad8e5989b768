Public Class BusquedaTests

    Private Shared ReadOnly Conexion As New Lazy(Of String)(Function() Ventana.Sustituto("prueba.sql"))

    Private Shared Function Entradas(ByVal Forma As BuscaElemento.Main) As String()
        Return Forma.chkLista.Items.Cast(Of String)().ToArray()
    End Function

    ' Types the value, presses Buscar and waits for the search to end.
    Private Shared Sub Busca(ByVal Forma As BuscaElemento.Main, ByVal Valor As String)
        Ventana.EnVentana(Forma, Sub()
                                     Forma.txtBusqueda.Text = Valor
                                     Forma.btnBuscar.PerformClick()
                                 End Sub)
        Ventana.Espera(Forma, Function() Not Forma.BackgroundWorker.IsBusy)
    End Sub

    ' Puts the query into the box, presses Ejecutar and waits for it to end.
    Private Shared Sub Ejecuta(ByVal Forma As BuscaElemento.Main, ByVal Query As String)
        Ventana.EnVentana(Forma, Sub()
                                     Forma.txtquery.Text = Query
                                     Forma.btnQuery.PerformClick()
                                 End Sub)
        Ventana.Espera(Forma, Function() Not Forma.BackgroundWorkerSQL.IsBusy)
    End Sub

    <Fact>
    Sub BuscarListaLasColumnasDeTablasYVistasQueTienenElValor()
        Dim Forma = Ventana.Abrir(Conexion.Value)
        Try
            Busca(Forma, "an")
            Assert.Equal({"bd.dbo.clientes.nombre", "bd.dbo.proveedores.contacto", "bd.dbo.vista_clientes.nombre"}, Entradas(Forma))
            Assert.EndsWith("Operación Terminada.......", Forma.txtResultado.Text)
            Assert.Equal(100, Forma.ProgressBar.Value)
            Assert.True(Forma.btnBuscar.Enabled)
            Assert.False(Forma.btnCancelar.Enabled)
        Finally
            Ventana.Cerrar(Forma)
        End Try
    End Sub

    <Fact>
    Sub CancelarDetieneLaBusqueda()
        Dim Script As String = Path.GetTempFileName()
        Dim Texto As New Text.StringBuilder
        For i As Integer = 1 To 1000
            Texto.AppendLine("CREATE TABLE t" & i & " (c TEXT); INSERT INTO t" & i & " VALUES ('x');")
        Next
        File.WriteAllText(Script, Texto.ToString())
        Dim Forma = Ventana.Abrir(Ventana.Sustituto(Script))
        Try
            Ventana.EnVentana(Forma, Sub()
                                         Forma.txtBusqueda.Text = "x"
                                         Forma.btnBuscar.PerformClick()
                                     End Sub)
            Ventana.Espera(Forma, Function() Forma.chkLista.Items.Count > 0)
            Ventana.EnVentana(Forma, Sub() Forma.btnCancelar.PerformClick())
            Ventana.Espera(Forma, Function() Not Forma.BackgroundWorker.IsBusy)
            Assert.Contains("Operación Cancelada.......", Forma.txtResultado.Text)
            Assert.True(Forma.btnBuscar.Enabled)
            Assert.InRange(Forma.chkLista.Items.Count, 1, 999)
        Finally
            Ventana.Cerrar(Forma)
            File.Delete(Script)
        End Try
    End Sub

    <Fact>
    Sub ElegirUnaEntradaEscribeSuSelect()
        Dim Forma = Ventana.Abrir(Conexion.Value)
        Try
            Busca(Forma, "an")
            Ventana.EnVentana(Forma, Sub() Forma.chkLista.SelectedIndex = 1)
            Assert.Equal("SELECT * FROM bd.dbo.proveedores WHERE contacto LIKE '%an%' ", Forma.txtquery.Text)
        Finally
            Ventana.Cerrar(Forma)
        End Try
    End Sub

    <Fact>
    Sub EjecutarLlenaLaGrilla()
        Dim Forma = Ventana.Abrir(Conexion.Value)
        Try
            Ejecuta(Forma, "SELECT * FROM bd.dbo.clientes WHERE nombre LIKE '%an%' ")
            Dim Tabla As DataTable = Forma.dgv.DataSource
            Assert.Equal({"Ana", "Juan"}, Tabla.Rows.Cast(Of DataRow)().Select(Function(r) r("nombre").ToString()).ToArray())
            Assert.True(Forma.btnQuery.Enabled)
        Finally
            Ventana.Cerrar(Forma)
        End Try
    End Sub

    ' Error paths and the empty value.

    <Fact>
    Sub UnValorVacioListaCadaColumnaConAlgunValor()
        Dim Forma = Ventana.Abrir(Conexion.Value)
        Try
            Busca(Forma, "")
            Assert.Equal({"bd.dbo.clientes.id", "bd.dbo.clientes.nombre", "bd.dbo.clientes.ciudad", "bd.dbo.proveedores.id", "bd.dbo.proveedores.contacto",
                          "bd.dbo.productos.id", "bd.dbo.productos.precio", "bd.dbo.vista_clientes.nombre"}, Entradas(Forma))
        Finally
            Ventana.Cerrar(Forma)
        End Try
    End Sub

    <Fact>
    Sub UnPuertoCerradoTerminaSinEntradas()
        Dim Forma = Ventana.Abrir("Data Source=127.0.0.1," & Ventana.PuertoLibre() & ";Initial Catalog=bd;User ID=user;Password=pwd;Connect Timeout=2")
        Try
            Busca(Forma, "an")
            Assert.Empty(Entradas(Forma))
            Assert.EndsWith("Operación Terminada.......", Forma.txtResultado.Text)
            Assert.True(Forma.btnBuscar.Enabled)
            Assert.Equal("Buscar", Forma.btnBuscar.Text)
            Assert.False(Forma.btnCancelar.Enabled)
        Finally
            Ventana.Cerrar(Forma)
        End Try
    End Sub

    <Fact>
    Sub UnaQueryInvalidaDejaLaGrillaComoEstaba()
        Dim Forma = Ventana.Abrir(Conexion.Value)
        Try
            Ejecuta(Forma, "SELECT * FROM clientes")
            Dim Antes As Object = Forma.dgv.DataSource
            Ejecuta(Forma, "SELECT * FROM no_existe")
            Assert.Same(Antes, Forma.dgv.DataSource)
            Assert.True(Forma.btnQuery.Enabled)
        Finally
            Ventana.Cerrar(Forma)
        End Try
    End Sub

End Class

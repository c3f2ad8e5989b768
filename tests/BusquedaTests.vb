Public Class BusquedaTests

    Private Shared ReadOnly Conexion As New Lazy(Of String)(Function() Ventana.Sustituto("prueba.sql"))

    Private Shared Function Entradas(ByVal Forma As BuscaElemento.Main) As String()
        Return Forma.lstColumnas.Items.Cast(Of String)().ToArray()
    End Function

    ' Types the text into the box and presses the button; with a worker, waits for it to end.
    Private Shared Sub Pulsa(ByVal Forma As BuscaElemento.Main, ByVal Caja As TextBox, ByVal Texto As String, ByVal Boton As Button,
                             Optional ByVal Trabajador As ComponentModel.BackgroundWorker = Nothing)
        Ventana.EnVentana(Forma, Sub()
                                     Caja.Text = Texto
                                     Boton.PerformClick()
                                 End Sub)
        ' With no worker given, the call returns as soon as the click handler has run inside
        ' Invoke, so the caller must wait itself, as CancelarDetieneLaBusqueda does.
        If Trabajador IsNot Nothing Then Ventana.Espera(Forma, Function() Not Trabajador.IsBusy)
    End Sub

    Private Shared Sub Busca(ByVal Forma As BuscaElemento.Main, ByVal Valor As String)
        Pulsa(Forma, Forma.txtBusqueda, Valor, Forma.btnBuscar, Forma.BackgroundWorker)
    End Sub

    Private Shared Sub Ejecuta(ByVal Forma As BuscaElemento.Main, ByVal Query As String)
        Pulsa(Forma, Forma.txtquery, Query, Forma.btnQuery, Forma.BackgroundWorkerSQL)
    End Sub

    ' The search has ended and the buttons stand as before it.
    Private Shared Sub Terminada(ByVal Forma As BuscaElemento.Main)
        Assert.EndsWith("Operación Terminada.......", Forma.txtResultado.Text)
        Assert.True(Forma.btnBuscar.Enabled)
        Assert.Equal("Buscar", Forma.btnBuscar.Text)
        Assert.False(Forma.btnCancelar.Enabled)
    End Sub

    <Fact>
    Sub BuscarListaLasColumnasDeTablasYVistasQueTienenElValor()
        Dim Forma = Ventana.Abrir(Conexion.Value)
        Try
            Busca(Forma, "an")
            Assert.Equal({"bd.dbo.clientes.nombre", "bd.dbo.proveedores.contacto", "bd.ventas.facturas.cliente", "bd.dbo.vista_clientes.nombre"}, Entradas(Forma))
            Assert.Equal(100, Forma.ProgressBar.Value)
            Terminada(Forma)
        Finally
            Ventana.Cerrar(Forma)
        End Try
    End Sub

    <Fact>
    Sub CancelarDetieneLaBusqueda()
        Dim Texto As New Text.StringBuilder
        ' The 1000 one-row tables make the search long enough for the cancel click to land while
        ' it runs, and each table holds 'x', so each one adds an entry.
        For i As Integer = 1 To 1000
            Texto.AppendLine("CREATE TABLE t" & i & " (c TEXT); INSERT INTO t" & i & " VALUES ('x');")
        Next
        Dim Forma = Ventana.Abrir(Ventana.SustitutoCon(Texto.ToString()))
        Try
            Pulsa(Forma, Forma.txtBusqueda, "x", Forma.btnBuscar)
            Ventana.Espera(Forma, Function() Forma.lstColumnas.Items.Count > 0)
            Ventana.EnVentana(Forma, Sub() Forma.btnCancelar.PerformClick())
            Ventana.Espera(Forma, Function() Not Forma.BackgroundWorker.IsBusy)
            Assert.Contains("Operación Cancelada.......", Forma.txtResultado.Text)
            Assert.True(Forma.btnBuscar.Enabled)
            ' A count between 1 and 999 shows that the search stopped part way: after the first
            ' table matched but before all 1000 did.
            Assert.InRange(Forma.lstColumnas.Items.Count, 1, 999)
        Finally
            Ventana.Cerrar(Forma)
        End Try
    End Sub

    <Fact>
    Sub ElegirUnaEntradaEscribeSuSelect()
        Dim Forma = Ventana.Abrir(Conexion.Value)
        Try
            Busca(Forma, "an")
            ' Index 1 is proveedores.contacto, and selecting it writes a bracketed SELECT with the
            ' searched value inside a LIKE pattern, trailing space included.
            Ventana.EnVentana(Forma, Sub() Forma.lstColumnas.SelectedIndex = 1)
            Assert.Equal("SELECT * FROM [bd].[dbo].[proveedores] WHERE [contacto] LIKE '%an%' ", Forma.txtquery.Text)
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
            ' With an empty value, the expected list holds ten entries over the same tables and
            ' view, in the same table-then-view order.
            Busca(Forma, "")
            Assert.Equal({"bd.dbo.clientes.id", "bd.dbo.clientes.nombre", "bd.dbo.clientes.ciudad", "bd.dbo.productos.id", "bd.dbo.productos.precio",
                          "bd.dbo.proveedores.id", "bd.dbo.proveedores.contacto", "bd.ventas.facturas.id", "bd.ventas.facturas.cliente",
                          "bd.dbo.vista_clientes.nombre"}, Entradas(Forma))
        Finally
            Ventana.Cerrar(Forma)
        End Try
    End Sub

    <Fact>
    Sub UnaConexionFallidaTerminaSinEntradasYConSuError()
        ' PuertoLibre stops its listener before returning, so nothing answers on that port and the
        ' connection fails within the two-second timeout.
        Dim Forma = Ventana.Abrir(Ventana.Cadena(Ventana.PuertoLibre()) & ";Connect Timeout=2")
        Try
            Busca(Forma, "an")
            Assert.Empty(Entradas(Forma))
            ' (?s) lets .+ run across the line breaks of the error text that sits between the
            ' start and end markers.
            Assert.Matches("(?s)^Ejecutando\.\.\..+Operación Terminada\.+$", Forma.txtResultado.Text)
            Terminada(Forma)
            ' A connection string that doesn't parse.
            Ventana.EnVentana(Forma, Sub() Forma.txtConnectionString.Text = "no es una cadena")
            Busca(Forma, "an")
            Assert.Matches("(?s)^Ejecutando\.\.\..+Operación Terminada\.+$", Forma.txtResultado.Text)
        Finally
            Ventana.Cerrar(Forma)
        End Try
    End Sub

    <Fact>
    Sub UnaBaseSinTablasTerminaSinError()
        ' A script holding only a comment leaves SQLite with no tables, so the status shows the
        ' two markers with nothing between them.
        Dim Forma = Ventana.Abrir(Ventana.SustitutoCon("-- No tables."))
        Try
            Busca(Forma, "an")
            Assert.Equal("Ejecutando...Operación Terminada.......", Forma.txtResultado.Text)
        Finally
            Ventana.Cerrar(Forma)
        End Try
    End Sub

    <Fact>
    Sub UnaQueryInvalidaDejaLaGrillaComoEstabaYMuestraSuError()
        Dim Forma = Ventana.Abrir(Conexion.Value)
        Try
            Ejecuta(Forma, "SELECT * FROM clientes")
            ' The first valid query fills the grid, so the failed one can be shown to leave that
            ' same DataSource object in place.
            Dim Antes As Object = Forma.dgv.DataSource
            Ejecuta(Forma, "SELECT * FROM no_existe")
            Assert.Same(Antes, Forma.dgv.DataSource)
            Assert.Contains("no_existe", Forma.txtResultado.Text)
            Assert.True(Forma.btnQuery.Enabled)
        Finally
            Ventana.Cerrar(Forma)
        End Try
    End Sub

End Class

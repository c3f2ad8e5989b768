' Searches every table and view of a SQL Server database for a text, then lets the user run a
' query on a hit. A click on btnBuscar starts BackgroundWorker, whose DoWork calls RecorreTablas.
' That lists tables and views with sp_tables, and BuscaEnTabla lists each one's columns with
' sp_columns and runs a LIKE query per column, adding matching columns to lstColumnas. Picking an
' entry writes a SELECT into txtquery, and btnQuery runs that text on BackgroundWorkerSQL and
' binds the result to dgv. Worker code updates controls only through the wrappers at the top,
' which re-invoke themselves on the UI thread when needed.
Imports System.Data.SqlClient
Public Class Main

    Public Delegate Sub EditaTextoCallback(ByVal Objeto As Object, ByVal Concatena As Boolean, ByVal Texto As String)
    ''' <summary>
    ''' Objeto is late bound, so any control with InvokeRequired and Text works. From a worker
    ''' thread the call re-enters itself through Me.Invoke, which blocks until the UI thread has run
    ''' it. Concatena True appends to the current text instead of replacing it.
    ''' </summary>
    Private Sub EditaTexto(ByVal Objeto As Object, ByVal Concatena As Boolean, ByVal Texto As String)

        If Objeto.InvokeRequired Then
            Dim S As New EditaTextoCallback(AddressOf EditaTexto)
            Me.Invoke(S, New Object() {Objeto, Concatena, Texto})
        Else
            If Concatena = False Then
                Objeto.Text = Texto
            Else
                Objeto.Text += Texto
            End If
        End If
    End Sub
    Public Delegate Sub HabilitaBusquedaCallback(ByVal boton As Button, ByVal Habilita As Boolean, ByVal Texto As String)
    ''' <summary>
    ''' Sets both Enabled and the caption in one call; btnBuscar, btnCancelar and btnQuery all use
    ''' it to switch between idle and working states.
    ''' </summary>
    Private Sub HabilitaBusqueda(ByVal boton As Button, ByVal Habilita As Boolean, ByVal Texto As String)

        If boton.InvokeRequired Then
            Dim S As New HabilitaBusquedaCallback(AddressOf HabilitaBusqueda)
            Me.Invoke(S, New Object() {boton, Habilita, Texto})
        Else
            boton.Enabled = Habilita
            boton.Text = Texto
        End If
    End Sub
    Public Delegate Sub ValorProgressBarCallback(ByVal Barra As ProgressBar, ByVal Valor As Integer)
    ''' <summary>
    ''' Callers pass 0 to 100, the default range of a ProgressBar; a value outside Minimum..Maximum
    ''' makes the Value setter throw.
    ''' </summary>
    Private Sub ValorProgressBar(ByVal Barra As ProgressBar, ByVal Valor As Integer)

        If Barra.InvokeRequired Then
            Dim S As New ValorProgressBarCallback(AddressOf ValorProgressBar)
            Me.Invoke(S, New Object() {Barra, Valor})
        Else
            Barra.Value = Valor
        End If
    End Sub
    Public Delegate Sub ItemCallback(ByVal Limpia As Boolean, ByVal Texto As String)
    ''' <summary>
    ''' With Limpia True the list is cleared and Texto is ignored; otherwise Texto is added as a new
    ''' entry.
    ''' </summary>
    Private Sub Item(ByVal Limpia As Boolean, ByVal Texto As String)

        If lstColumnas.InvokeRequired Then
            Dim S As New ItemCallback(AddressOf Item)
            Me.Invoke(S, New Object() {Limpia, Texto})
        Else

            If Limpia = False Then
                lstColumnas.Items.Add(Texto)
            Else
                lstColumnas.Items.Clear()
            End If

        End If

    End Sub
    Public Delegate Sub AsignaDTCallback(ByVal dt As DataTable)
    ''' <summary>
    ''' Binds the table to the grid on the UI thread, replacing any earlier result.
    ''' </summary>
    Private Sub AsignaDT(ByVal dt As DataTable)

        If dgv.InvokeRequired Then
            Dim S As New AsignaDTCallback(AddressOf AsignaDT)
            Me.Invoke(S, New Object() {dt})
        Else
            dgv.DataSource = dt
            dgv.Refresh()
        End If

    End Sub
    Private Sub btnBuscar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuscar.Click

        ' RecorreTablas disables this button once the work starts; a click before that finds the worker busy.
        If Not BackgroundWorker.IsBusy Then BackgroundWorker.RunWorkerAsync()

    End Sub

    ''' <summary>
    ''' Raised on the thread that called RunWorkerAsync, here the UI thread from the click handler,
    ''' so the wrappers take their direct branch.
    ''' </summary>
    Private Sub BackgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker.ProgressChanged

        ValorProgressBar(ProgressBar, e.ProgressPercentage)
        EditaTexto(valPercent, False, e.ProgressPercentage & "%")

    End Sub

    Private Sub BackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker.RunWorkerCompleted

        ' RecorreTablas catches its own SQL errors, so e.Error is set only by failures outside its
        ' Try, such as the adapter construction. The finished message is appended in every case,
        ' including after a cancel.
        If e.Error IsNot Nothing Then EditaTexto(txtResultado, True, e.Error.Message & ".......")
        EditaTexto(txtResultado, True, "Operación Terminada.......")
        HabilitaBusqueda(btnBuscar, True, "Buscar")
        HabilitaBusqueda(btnCancelar, False, "Cancelar")

    End Sub

    ''' <summary>
    ''' Runs on a pool thread; every control update inside RecorreTablas goes through the Invoke
    ''' wrappers.
    ''' </summary>
    Private Sub BackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker.DoWork

        RecorreTablas()

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click

        If BackgroundWorker.IsBusy Then

            ' Cancellation is only a request: RecorreTablas checks it between tables, so the table
            ' being searched finishes before the loop exits.
            HabilitaBusqueda(btnCancelar, False, "Cancelar")
            BackgroundWorker.CancelAsync()
            EditaTexto(txtResultado, True, "Operación Cancelada.......")
            EditaTexto(valPercent, False, "")
            ValorProgressBar(ProgressBar, 0)

        End If

    End Sub

    ''' <summary>
    ''' Resets the result text, buttons, list and bar before the search, so a new run starts from an
    ''' empty list.
    ''' </summary>
    Private Sub RecorreTablas()

        EditaTexto(txtResultado, False, "Ejecutando...")
        EditaTexto(valPercent, False, "")
        HabilitaBusqueda(btnBuscar, False, "Trabajando...")
        HabilitaBusqueda(btnCancelar, True, "Cancelar")
        Item(True, "")
        ValorProgressBar(ProgressBar, 0)

        Dim SqlStmt As String = " sp_tables @table_type = ""'TABLE','VIEW'"""
        Dim SQLAdapter As New SqlDataAdapter(SqlStmt, txtConnectionString.Text)
        Dim Tablas As New DataTable("Tablas")

        Try

            SQLAdapter.Fill(Tablas)

            Dim row As System.Data.DataRow = Nothing
            Dim Recorridas As Integer = 0

            '//DataSet Cargado con la consulta
            For Each row In Tablas.Rows

                ' Leaving here skips the final 100% report, so the bar stays where the cancel
                ' handler put it.
                If BackgroundWorker.CancellationPending = True Then
                    Exit Sub
                Else
                    ' Percent of tables already handed to BuscaEnTabla. For example, 50 rows at
                    ' Recorridas = 10 gives 10 / (50 / 100) = 20.
                    BackgroundWorker.ReportProgress(CInt((Recorridas / (Tablas.Rows.Count / 100))))
                    ' Fields 1 and 2 of the sp_tables result are the owner and the table or view name.
                    BuscaEnTabla(row(1).ToString, row(2).ToString)
                    Recorridas = Recorridas + 1
                End If

            Next

            ' The final report is always 100: with 50 rows, 50 / (50 / 100) = 100. The guard keeps
            ' an empty result out of a 0 / 0 division.
            If Tablas.Rows.Count > 0 Then BackgroundWorker.ReportProgress(CInt((Tablas.Rows.Count / (Tablas.Rows.Count / 100))))

        Catch ex As Exception
            EditaTexto(txtResultado, True, ex.Message & ".......")
        End Try

    End Sub

    Private Function Delimita(ByVal Nombre As String) As String

        ' Bracket-quotes a name for T-SQL, doubling any "]" so the name cannot close the bracket
        ' early: a]b becomes [a]]b].
        Return "[" & Nombre.Replace("]", "]]") & "]"

    End Function

    ''' <summary>
    ''' Lists the columns of one table with sp_columns (table name first, then owner) and tests each
    ''' column separately, so one hit lists only the columns that matched.
    ''' </summary>
    Private Sub BuscaEnTabla(ByVal Propietario As String, ByVal Tabla As String)

        Dim SqlStmt As String = " sp_columns " & Delimita(Tabla) & ", " & Delimita(Propietario)
        Dim SQLAdapter As New SqlDataAdapter(SqlStmt, txtConnectionString.Text)
        Dim Columnas As New DataTable("Columnas")

        Try

            SQLAdapter.Fill(Columnas)

            Dim row As System.Data.DataRow = Nothing

            '//DataSet Cargado con la consulta
            For Each row In Columnas.Rows

                ' Each column gets its own connection.
                Dim cn As New SqlConnection(txtConnectionString.Text)
                Try
                    ' Field 3 of the sp_columns result is the column name.
                    SqlStmt = " SELECT * FROM " & Delimita(Propietario) & "." & Delimita(Tabla) & " WHERE " & Delimita(row(3).ToString) & " LIKE @Busqueda "
                    Dim cm As New SqlCommand(SqlStmt)
                    ' The search text is wrapped in % for a contains match and passed as a
                    ' parameter, so quotes in it need no escaping.
                    cm.Parameters.AddWithValue("@Busqueda", "%" & txtBusqueda.Text & "%")
                    cm.Connection = cn
                    cm.Connection.Open()
                    Dim dr As SqlDataReader = cm.ExecuteReader()

                    ' Only whether a row exists matters; the rows themselves are never read.
                    If dr.HasRows = True Then
                        ' The entry is database.owner.table.column, taken from the first four
                        ' sp_columns fields. lstColumnas_SelectedIndexChanged splits it at "." and
                        ' expects these four parts in this order.
                        Item(False, row(0).ToString & "." & row(1).ToString & "." & row(2).ToString & "." & row(3).ToString)
                    End If
                    cm.Connection.Close()
                    cm = Nothing
                    dr = Nothing
                Catch ex As Exception
                    ' A failing query, such as one on a column type LIKE cannot take, closes the
                    ' connection and the loop moves on to the next column.
                    cn.Close()
                End Try


            Next

            Exit Sub

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Clicks while the query worker is busy are ignored.
    ''' </summary>
    Private Sub btnQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuery.Click

        If Not BackgroundWorkerSQL.IsBusy Then BackgroundWorkerSQL.RunWorkerAsync()

    End Sub

    Private Sub lstColumnas_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstColumnas.SelectedIndexChanged

        Dim Item As String = lstColumnas.SelectedItem
        ' Clearing the list for a new search raises this event with nothing picked.
        If Item Is Nothing Then Exit Sub
        Dim arr As String() = Item.Split(".")
        ' The text is embedded directly in the statement, with single quotes doubled, so the user
        ' can read and edit the query before running it.
        txtquery.Text = "SELECT * FROM " & Delimita(arr(0)) & "." & Delimita(arr(1)) & "." & Delimita(arr(2)) & " WHERE " & Delimita(arr(3)) & " LIKE '%" & txtBusqueda.Text.Replace("'", "''") & "%' "

    End Sub
    Private Sub BackgroundWorkerSQL_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorkerSQL.DoWork

        ' Called from DoWork, so the disable goes through Invoke; RunWorkerCompleted turns the
        ' button back on.
        HabilitaBusqueda(btnQuery, False, "Ejecutar")

        Try
            Dim SqlStmt As String = txtquery.Text
            Dim cn As New SqlConnection(txtConnectionString.Text)
            Dim trabajo As Integer

            Dim Adaptador As New SqlDataAdapter(SqlStmt, cn)
            Dim ds As New DataTable
            ' Fill opens the connection itself and closes it again when done.
            Adaptador.Fill(ds)
            AsignaDT(ds)

            ' Runs only after the data is bound, so the bar moves from 0 to 100 at the end:
            ' trabajo / 10 gives 0 at 0 and 100 at 1000.
            For trabajo = 0 To 1000
                BackgroundWorkerSQL.ReportProgress(CInt(trabajo / 10))
            Next trabajo

            Adaptador = Nothing

        Catch ex As Exception
            ' Unlike the search path, this replaces the result text instead of appending to it.
            EditaTexto(txtResultado, False, ex.Message)
        End Try

    End Sub
    Private Sub BackgroundWorkerSQL_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorkerSQL.ProgressChanged

        ValorProgressBar(ProgressBarSQL, e.ProgressPercentage)

    End Sub

    Private Sub BackgroundWorkerSQL_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorkerSQL.RunWorkerCompleted

        HabilitaBusqueda(btnQuery, True, "Ejecutar")

    End Sub


End Class

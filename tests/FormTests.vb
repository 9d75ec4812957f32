' Tests of frmDgv's jobs, run with Mono under Xvfb on the SQL Server stand-in's fresh database. They
' create the form as the program does, press its buttons and read what it shows; a timer closes each
' message box, noting its text and the grid's rows (";Codigo=Nome") at that moment.
Module FormTests
    ''' <summary>
    ''' The one form all checks share; they run in order on the same database, so rows added or
    ''' changed by one check are there for the next.
    ''' </summary>
    Private form As frmDgv
    ''' <summary>
    ''' Filled only by CloseMessageBoxes, in step with grids: grids(i) is the grid as it stood when
    ''' the box with messages(i) was closed.
    ''' </summary>
    Private ReadOnly messages As New List(Of String)
    Private ReadOnly grids As New List(Of String)
    Private passed, failed As Integer

    Sub Main()
        form = New frmDgv()
        form.Show()
        ' A message box blocks PerformClick until it closes, so this timer closes it every 50 ms.
        ' The timer ticks inside the box's modal loop.
        Dim boxes As New Timer With {.Interval = 50}
        AddHandler boxes.Tick, AddressOf CloseMessageBoxes
        boxes.Start()
        ' Order matters: OperationsKeepRow24 adds row 24, OneRowWithNullShowsError nulls every
        ' Estado, and ServerDownShowsErrors changes the connection string and then restores it.
        Check("the grid shows every column and row of Clientes", AddressOf GridShowsClientes)
        Check("the text box shows one row's Nome, Cidade and Estado", AddressOf OneRowShowsNomeCidadeEstado)
        Check("the label shows the count of rows", AddressOf TotalShowsCount)
        Check("the operations add, rename and delete the TESTE row, then report success", AddressOf OperationsShowEachStep)
        Check("with a client in row 24 the operations work on the new row 25 and keep that client", AddressOf OperationsKeepRow24)
        Check("a NULL Estado ends the one-row job in its error, the text box unchanged", AddressOf OneRowWithNullShowsError)
        Check("with the server down each job shows its error and the form stays usable", AddressOf ServerDownShowsErrors)
        Console.WriteLine($"{passed} passed, {failed} failed")
        ' The exit code is 1 if any check failed, so a script can see the result.
        Environment.Exit(If(failed = 0, 0, 1))
    End Sub

    Private Sub Check(name As String, test As Func(Of Boolean))
        ' Emptied so that each check counts only the boxes its own clicks opened.
        messages.Clear()
        grids.Clear()
        Dim ok As Boolean
        Try
            ' A thrown exception leaves ok False, so it counts as a failure after being printed.
            ok = test()
        Catch ex As Exception
            Console.WriteLine(ex)
        End Try
        If ok Then passed += 1 Else failed += 1
        Console.WriteLine(If(ok, "passed: ", "FAILED: ") & name & If(ok, "", " | messages: " & String.Join(" | ", messages)))
    End Sub

    ' Mono's message box keeps its text in the field msgbox_text.
    Private Sub CloseMessageBoxes(sender As Object, e As EventArgs)
        ' Every open form except the one under test is taken as a message box. ToList copies the
        ' list first, because Close changes OpenForms during the loop.
        For Each box In Application.OpenForms.OfType(Of Form)().Where(Function(f) f IsNot form).ToList()
            messages.Add(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
            ' Leading and trailing semicolons make a test such as Contains(";24=TESTE;") match
            ' whole cells only, so a row 240 or a longer name can't match.
            grids.Add(String.Concat(From row In form.dgvReader.Rows.Cast(Of DataGridViewRow)()
                                    Where Not row.IsNewRow Select $";{row.Cells(0).Value}={row.Cells(1).Value}") & ";")
            box.Close()
        Next
    End Sub

    ' Runs SQL apart from the form, on the same connection string, with @p0, @p1... as parameters.
    Private Function Query(sql As String, ParamArray values As Object()) As DataTable
        ' Reads the settings again on every call, so a query follows any change
        ' ServerDownShowsErrors makes to connSQL.
        Using conn As New SqlConnection(Global.dgvReader.My.MySettings.Default.connSQL), command As New SqlCommand(sql, conn)
            For i = 0 To values.Length - 1
                command.Parameters.AddWithValue("@p" & i, values(i))
            Next
            conn.Open()
            Dim table As New DataTable()
            table.Load(command.ExecuteReader())
            Return table
        End Using
    End Function

    Private Function GridShowsClientes() As Boolean
        form.btnDgv.PerformClick()
        Dim table = Query("SELECT * FROM Clientes"), grid = form.dgvReader
        ' The grid's row count is one more than the table's, for the new row the grid keeps at its
        ' end, which CloseMessageBoxes also skips.
        If grid.Columns.Count <> table.Columns.Count OrElse grid.Rows.Count - 1 <> table.Rows.Count Then Return False
        For c = 0 To table.Columns.Count - 1
            If grid.Columns(c).HeaderText <> table.Columns(c).ColumnName Then Return False
            For r = 0 To table.Rows.Count - 1
                ' Equals compares type and value, so a cell must hold the same type as the query
                ' returns, not just the same text.
                If Not Equals(grid(c, r).Value, table.Rows(r)(c)) Then Return False
            Next
        Next
        Return messages.Count = 0
    End Function

    Private Function OneRowShowsNomeCidadeEstado() As Boolean
        form.btnLinhaUnica.PerformClick()
        Dim first = Query("SELECT * FROM Clientes").Rows(0)
        ' Expects the first row's Nome, Cidade and Estado joined by single spaces, for example
        ' "Ana Recife PE".
        Return form.txtLinha.Text = $"{first("Nome")} {first("Cidade")} {first("Estado")}" AndAlso messages.Count = 0
    End Function

    Private Function TotalShowsCount() As Boolean
        form.btnTotal.PerformClick()
        Return form.lblTotal.Text = Query("SELECT * FROM Clientes").Rows.Count & " registros." AndAlso messages.Count = 0
    End Function

    Private Function OperationsShowEachStep() As Boolean
        form.btnOperacoes.PerformClick()
        ' Three boxes: after the insert, after the update, and the final report. The grid shows
        ' row 24 as TESTE, then renamed, then gone.
        Return messages.Count = 3 AndAlso grids(0).Contains(";24=TESTE;") AndAlso grids(1).Contains(";24=NOME ALTERADO;") AndAlso
            Not grids(2).Contains(";24=") AndAlso messages(2) = "INSERT, UPDATE, e DELETE foram executados com sucesso..."
    End Function

    Private Function OperationsKeepRow24() As Boolean
        ' With Codigo 24 already taken, the operations must pick 25 for their row and must leave
        ' this client in the grid.
        Query("INSERT INTO Clientes (Codigo,Nome) VALUES (@p0,@p1)", 24, "Outro Cliente")
        form.btnOperacoes.PerformClick()
        Return messages.Count = 3 AndAlso grids(0).Contains(";25=TESTE;") AndAlso grids(1).Contains(";25=NOME ALTERADO;") AndAlso
            grids(2).Contains(";24=Outro Cliente;") AndAlso Not grids(2).Contains(";25=") AndAlso
            messages(2) = "INSERT, UPDATE, e DELETE foram executados com sucesso..."
    End Function

    Private Function OneRowWithNullShowsError() As Boolean
        ' Sets Estado to NULL in every row, so the first row read by the one-row job has a NULL
        ' there.
        Query("UPDATE Clientes SET Estado = @p0", DBNull.Value)
        Dim before = form.txtLinha.Text
        form.btnLinhaUnica.PerformClick()
        Return messages.Count = 1 AndAlso form.txtLinha.Text = before
    End Function

    ' Points the connection string at a port where nothing listens, then back.
    Private Function ServerDownShowsErrors() As Boolean
        Dim settings = Global.dgvReader.My.MySettings.Default, running = settings.connSQL
        ' For example, a connection string ending in ",1433" then points at port 1, where nothing
        ' listens.
        settings("connSQL") = running.Replace("1433", "1")
        Dim shown As New List(Of Integer)
        For Each button In {form.btnDgv, form.btnLinhaUnica, form.btnTotal, form.btnOperacoes}
            button.PerformClick()
            shown.Add(messages.Count)
        Next
        settings("connSQL") = running
        form.btnTotal.PerformClick()
        ' Counts 1,2,3,5 mean one box each for the first three jobs and two for the operations.
        ' After connSQL is restored, btnTotal must work again.
        Return String.Join(",", shown) = "1,2,3,5" AndAlso messages(4) = "Ocorreu uma falha nas operações de INSERT e/ou UPDATE e/ou DELETE." AndAlso
            form.lblTotal.Text = Query("SELECT * FROM Clientes").Rows.Count & " registros."
    End Function
End Module

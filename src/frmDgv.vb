Imports System.Data.SqlClient
Public Class frmDgv

    Private Sub btnDgv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDgv.Click
        Call carregaDataGridView()
    End Sub

    Private Sub btnLinhaUnica_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLinhaUnica.Click
        Dim conn As New SqlConnection(My.Settings.connSQL)
        Try

            Dim cmd As SqlCommand
            Dim dtr As SqlDataReader
            Dim sSQL As String
            Dim strNome, strCidade, strEstado As String

            conn.Open()
            sSQL = "SELECT Codigo,Nome,Cidade,Estado FROM Clientes"
            cmd = New SqlCommand(sSQL, conn)
            cmd.CommandType = CommandType.Text
            ' SingleRow returns at most one row, and CloseConnection closes the connection as soon
            ' as the reader is closed. With no ORDER BY, the row returned is whichever one the
            ' server sends first.
            dtr = cmd.ExecuteReader(CommandBehavior.SingleRow Or CommandBehavior.CloseConnection)
            ' com um DataReader
            With dtr
                If .HasRows Then
                    .Read()

                    ' The ordinals follow the SELECT list, so 1 is Nome, 2 is Cidade and 3 is
                    ' Estado. GetString throws on a NULL value, and the Catch then shows that
                    ' error.
                    strNome = .GetString(1)
                    strCidade = .GetString(2)
                    strEstado = .GetString(3)
                    txtLinha.Text = strNome & " " & strCidade & " " & strEstado
                End If
                ' DEVE-SE SEMPRE FECHAR O DATAREADER
                .Close()
            End With

        Catch ex As Exception
            MsgBox(ex.Message & ex.StackTrace)
        Finally
            'SEMPRE FECHE A CONEXÃO ASSIM QUE NÃO MAIS PRECISAR DA MESMA
            conn.Close()
        End Try
    End Sub

    Private Sub btnTotal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTotal.Click
        Dim conn As New SqlConnection(My.Settings.connSQL)
        Try


            conn.Open()
            Dim sSQL As String = "SELECT COUNT(*) FROM Clientes"
            Dim cmd As New SqlCommand(sSQL, conn)
            cmd.CommandType = CommandType.Text
            Dim iTotal As Integer
            '  O TOTAL É DEVOLVIDO PELO MÉTODO SCALAR EM UMA VARIAVEL E EXIBIDO NO LABEL
            iTotal = CType(cmd.ExecuteScalar(), Integer)
            lblTotal.Text = iTotal.ToString & " registros."
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            'SEMPRE FECHE A CONEXÃO ASSIM QUE NÃO MAIS PRECISAR DA MESMA
            conn.Close()
        End Try
    End Sub

    Private Sub btnOperacoes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOperacoes.Click
        Dim conn As New SqlConnection(My.Settings.connSQL)
        Dim sOperacao As String
        Dim iRegAfetados As Integer
        Try

            conn.Open()
            Dim sSql As String
            ' Day and month are both 05, so the date reads the same whether the server parses it
            ' as day-first or month-first.
            sSql = "INSERT Clientes (Nome,Endereco,Cidade,Estado,Email,Nascimento,Comentarios) VALUES ('TESTE', 'Rua Teste , 100','Lins','SP','teste@t.com','05/05/1975','teste')"
            Dim cmd As New SqlCommand(sSql, conn)
            cmd.CommandType = CommandType.Text
            iRegAfetados = cmd.ExecuteNonQuery()
            ' The key the server gave the new row, for the UPDATE and DELETE below.
            cmd.CommandText = "SELECT @@IDENTITY"
            cmd.Parameters.AddWithValue("@Codigo", cmd.ExecuteScalar())

            Call carregaDataGridView()
            ' Lets the grid repaint before the modal MsgBox blocks the UI thread.
            Application.DoEvents()
            MsgBox("Clique OK para continuar com as operações...")
            'UPDATE
            sSql = "UPDATE Clientes SET Nome = 'NOME ALTERADO' WHERE Codigo = @Codigo"
            ' The same command, open connection and @Codigo are reused, and only the SQL text changes.
            cmd.CommandText = sSql
            iRegAfetados += cmd.ExecuteNonQuery()
            Call carregaDataGridView()
            Application.DoEvents()
            MsgBox("Clique OK para continuar com as operações...")
            'DELETE
            sSql = "DELETE FROM Clientes WHERE Codigo = @Codigo"
            cmd.CommandText = sSql
            iRegAfetados += cmd.ExecuteNonQuery()
            Call carregaDataGridView()
        Catch ex As Exception
            MsgBox(ex.Message & " " & ex.StackTrace)
        Finally
            'SEMPRE FECHE A CONEXÃO ASSIM QUE NÃO MAIS PRECISAR DA MESMA
            conn.Close()
            ' The sum is 3 only when the insert, update and delete each touched exactly one row. A
            ' missing new row, or an exception partway through, leaves it lower.
            If iRegAfetados = 3 Then
                sOperacao = "INSERT, UPDATE, e DELETE foram executados com sucesso..."
            Else
                sOperacao = "Ocorreu uma falha nas operações de INSERT e/ou UPDATE e/ou DELETE."
            End If
            MsgBox(sOperacao)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid's columns and rows from every column of Clientes.
    ''' </summary>
    Private Sub carregaDataGridView()
        ' Criando uma Conexão Utilizando a ConnectionString criada nas configurações
        Dim conn As New SqlConnection(My.Settings.connSQL)
        Try
            ' Definido o Comando, aqui você pode 
            '  executar Procedures, Functions, Instruções SQL, etc

            ' Nesse exemplo específico não usamos parametros.
            Dim sSQL As String = "SELECT * FROM Clientes"

            Dim cmd As New SqlCommand(sSQL, conn)
            cmd.CommandType = CommandType.Text


            ' Declaramos um DataReader para carregar as linhas retornadas pelo comando
            Dim dtr As SqlDataReader
            ' Abrimos a conexao
            conn.Open()
            ' Executando o comando e preenchendo o DataReader
            dtr = cmd.ExecuteReader()

            With dtr
                'Ipular/Limpar o DataGridView
                dgvReader.Rows.Clear()
                dgvReader.Columns.Clear()
                ' Caso existam linhas (.HasRows)
                If .HasRows Then
                    ' definindo as COLUNAS e sua quantidade.
                    ' (aqui no exemplo usamos a tabela Clientes)
                    'Ler cada linha do Reader até não existir mais linhas.
                    Dim i As Integer
                    For i = 0 To .FieldCount - 1
                        ' The field name serves as both the column name and its header text.
                        dgvReader.Columns.Add(.GetName(i), .GetName(i))
                    Next
                    ' Irá ajustar automaticamente o tamanho das colunas com
                    'base no cabeÇalho delas
                    dgvReader.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.ColumnHeader

                    While .Read()
                        ' Criar um array de objetos com base no número de
                        ' colunas do DataReader
                        Dim values(i) As Object
                        ' jogar as colunas do DataReader no array criado
                        .GetValues(values)
                        ' adicionar o array ao DataGrid.
                        dgvReader.Rows.Add(values)
                    End While

                    .Close()
                End If
            End With
        Catch ex As Exception
            ' caso ocorra um erro, exibimos a mensagem
            MsgBox(ex.Message)
        Finally
            ' Ao final, caso a conexao se mantenha aberta, fechamos.
            conn.Close()
        End Try
    End Sub
End Class

Imports System.Data.SqlClient

Public Class Form1

    ' Evento de clique no botão "Obter Dados"
    Private Sub btnCarregar_Click(sender As Object, e As EventArgs) Handles btnCarregar.Click
        ' Settings are saved before the empty-field check, so values are kept even when the load
        ' is refused.
        My.Settings.servidor = txtServidor.Text
        My.Settings.utilizador = txtUsuario.Text
        My.Settings.password = txtSenha.Text
        My.Settings.bd = txtbancoDados.Text
        My.Settings.mesa = txtMesa.Text
        My.Settings.Save()
        ' Verificação básica de campos preenchidos
        If String.IsNullOrEmpty(txtServidor.Text) OrElse String.IsNullOrEmpty(txtbancoDados.Text) OrElse String.IsNullOrEmpty(txtUsuario.Text) OrElse String.IsNullOrEmpty(txtSenha.Text) Then
            MessageBox.Show("Por favor, preencha todos os campos.", "Aviso", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Construção da string de conexão a partir dos campos do formulário
        Dim servidor As String = txtServidor.Text
        Dim banco As String = txtbancoDados.Text
        Dim usuario As String = txtUsuario.Text
        Dim senha As String = txtSenha.Text
        Dim dataSelecionada As DateTime = DateTimePicker1.Value

        ' Construção da string de conexão
        Dim builder As New SqlConnectionStringBuilder() With {.DataSource = servidor, .InitialCatalog = banco, .UserID = usuario, .Password = senha}
        Dim connString As String = builder.ConnectionString

        ' Duration is computed only for event 6, as minutes from the latest event 1 of the same
        ' order at or before it. DATEDIFF counts minute boundaries: 12:05:50 to 12:23:10 gives 18.
        ' LEFT JOINs keep every history row even without a product, employee, post, centre or document.
        Dim query As String = "
       SELECT 
           hm.datahora as 'Data e Hora',
           hm.pedido as 'N. Pedido', 
           hm.mesa as Mesa, 
           hm.lugar as Lugar,
           hm.evento as Evento,
           CASE 
               WHEN hm.evento = 0 THEN 'Abertura de mesa'
               WHEN hm.evento = 1 THEN 'Pedido do produto'
               WHEN hm.evento = 2 THEN 'Transferência de consumo no ZSRest'
               WHEN hm.evento = 3 THEN 'Transferência de centro de produção (nos monitores)'
               WHEN hm.evento = 4 THEN 'Mudança de quantidade do produto no ZSRest'
               WHEN hm.evento = 5 THEN 'Anulação de pedido no ZSRest'
               WHEN hm.evento = 6 THEN 'Pedido pronto no monitor de cozinha'
               WHEN hm.evento = 7 THEN 'Pedido de conta'
               WHEN hm.evento = 8 THEN 'Pagamento'
               WHEN hm.evento = 9 THEN 'Pedido Entregue no monitor'
               WHEN hm.evento = 10 THEN 'Anulado na cozinha'
               WHEN hm.evento = 11 THEN 'Recuperado na cozinha'
               WHEN hm.evento = 12 THEN 'Limpar linhas'
               ELSE '' 
           END AS DescricaoEvento,
           CASE 
               WHEN hm.evento = 6 THEN 
                   DATEDIFF(
                       MINUTE, 
                       (SELECT TOP 1 hm2.datahora 
                        FROM historico_mesas hm2 
                        WHERE hm2.pedido = hm.pedido 
                          AND hm2.evento = 1 -- Evento de pedido do produto
                          AND hm2.datahora <= hm.datahora
                        ORDER BY hm2.datahora DESC), 
                       hm.datahora
                   )
               ELSE NULL 
           END AS 'Duração (minutos)', -- Nova coluna de duração
           hm.qtd as Qtd,
           ISNULL(p.descricao, '') AS Produto,  
           ISNULL(cpo.descricao, '') AS 'C. de Produção',
           ISNULL(ep.nome, 'ZMonitor') AS Empregado, 
           CASE 
               WHEN pt.versao LIKE '%ZSRestApp Interface%' THEN 'ZSRest App' 
               ELSE 'ZSREST' 
           END AS APP,
           ISNULL(hm.posto, '') AS Posto,
           ISNULL(pt.descricao, '') AS 'Nome do Posto', -- Nova coluna: Nome do posto
           ISNULL(pt.versao, '') AS 'Versão do Posto', -- Nova coluna: Versão do posto
           ISNULL(cpd.descricao, '') AS 'C. de P. Final', 
           hm.mesadestino as 'Mesa Final', 
           hm.lugardestino as 'Lugar Final',  
           ISNULL(p.codigo, '') AS 'Codigo Produto',        
           hm.id_linha AS 'ID Linha',
           hm.doc as Documento, 
           hm.serie as Serie, 
           hm.numero as Numero,
           ISNULL(d.nome, '') AS 'Cliente', -- Nova coluna: Cliente (nome)
           ISNULL(d.total, 0) AS 'Total Pago' -- Nova coluna: Total Pago
       FROM historico_mesas hm
       LEFT JOIN produtos p ON hm.codigo = p.codigo AND p.codigo <> 0
       LEFT JOIN empregados ep ON ep.codigo = hm.empregado
       LEFT JOIN postos pt ON hm.posto = pt.codigo
       LEFT JOIN centrosprod cpo ON hm.centro_prod_origem = cpo.codigo
       LEFT JOIN centrosprod cpd ON hm.centro_prod_destino = cpd.codigo
       LEFT JOIN documentos d ON hm.numero = d.numero AND hm.serie = d.serie AND hm.doc = d.doc -- JOIN com a tabela documentos
       WHERE CAST(hm.datahora AS DATE) = CAST(@dataausar AS DATE) -- Filtra apenas pela data
       ORDER BY hm.datahora;"

        ' Adicionar filtro de mesa, se selecionado
        If cmbMesas.SelectedIndex = 0 Then
            ' "Todas" foi selecionado
        ElseIf cmbMesas.SelectedIndex = 1 Then
            ' Replace rewrites every "WHERE" in the text, including the one in the duration
            ' subquery, so any condition prefixed here must only use aliases visible in both
            ' places (hm, cpo).
            query = query.Replace("WHERE", "WHERE hm.mesa LIKE '-%' AND") ' Filtra mesas que começam com '-'
        Else
            query = query.Replace("WHERE", "WHERE hm.mesa = @Mesa AND") ' Filtra pela mesa selecionada
        End If

        ' Verificar se um centro de produção foi selecionado
        If cmbCentrosProducao.SelectedIndex > 0 Then
            ' Runs after the table filter, so with both set the clause reads "WHERE cpo... AND
            ' hm.mesa... AND CAST(...)"; each prefix ends in AND to chain onto the date condition.
            query = query.Replace("WHERE", "WHERE cpo.descricao = @CentroProducao AND")
        End If

        Using connection As New SqlConnection(connString)
            Try
                connection.Open()

                ' Prepare a query com a string completa antes de passar para o SqlCommand
                Using command As New SqlCommand(query, connection)

                    ' Se uma mesa específica for selecionada, adicione o valor da mesa como parâmetro
                    If cmbMesas.SelectedIndex > 1 Then
                        ' The index test must match the Else branch above: @Mesa is added only
                        ' when the query text contains it. Indexes 2 and up hold values read from
                        ' historico_mesas; Integer.Parse throws on a non-numeric one, which the
                        ' Catch reports.
                        command.Parameters.Add("@Mesa", SqlDbType.Int).Value = Integer.Parse(cmbMesas.SelectedItem.ToString())
                    End If
                    ' Se um centro de produção foi selecionado, adicione o valor como parâmetro
                    If cmbCentrosProducao.SelectedIndex > 0 Then
                        ' Same condition as the centre filter above, so the parameter exists
                        ' exactly when the query uses it. The match is on description text, so
                        ' centres sharing a name are all included.
                        command.Parameters.Add("@CentroProducao", SqlDbType.VarChar).Value = cmbCentrosProducao.SelectedItem.ToString()
                    End If
                    ' The picker value carries the time of day too; the query compares only the
                    ' date part.
                    command.Parameters.Add("@dataausar", SqlDbType.DateTime).Value = dataSelecionada

                    Using adapter As New SqlDataAdapter(command)
                        Dim table As New DataTable()
                        adapter.Fill(table)
                        ' A new DataTable is bound on every load, so a previous event filter is
                        ' lost until the combo is refilled below.
                        dgvResultados.DataSource = table
                        ' Atualizar o ComboBox de filtros de evento
                        PreencherComboBoxEstados()
                    End Using
                End Using
            Catch ex As Exception
                ' Any failure, including connection, parse or fill, leaves the grid showing its
                ' previous data.
                MessageBox.Show("Erro ao carregar os dados: " & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    Private Sub PreencherComboBoxMesas()
        cmbMesas.Items.Clear()
        cmbMesas.Items.Add("Todas") ' Opção para exibir todas as mesas
        ' Index 1 is the "-" prefix branch in btnCarregar_Click; these two fixed items must stay
        ' at indexes 0 and 1.
        cmbMesas.Items.Add("Integração")

        ' Construção da string de conexão
        Dim builder As New SqlConnectionStringBuilder() With {.DataSource = txtServidor.Text, .InitialCatalog = txtbancoDados.Text, .UserID = txtUsuario.Text, .Password = txtSenha.Text}
        Dim connString As String = builder.ConnectionString

        Using connection As New SqlConnection(connString)
            Try
                connection.Open()

                ' Query para buscar mesas distintas
                Dim query As String = "SELECT DISTINCT mesa FROM historico_mesas ORDER BY mesa"

                Using command As New SqlCommand(query, connection)
                    Using reader As SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            ' Lists tables from the whole history, not only the selected day.
                            cmbMesas.Items.Add(reader("mesa").ToString()) ' Adiciona as mesas ao ComboBox
                        End While
                    End Using
                End Using
            Catch ex As Exception
                MessageBox.Show("Erro ao carregar as mesas: " & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using

        ' Seleciona a primeira opção por padrão
        cmbMesas.SelectedIndex = 0
    End Sub

    Private Sub PreencherComboBoxCentrosProducao()
        cmbCentrosProducao.Items.Clear()
        ' Index 0 means no centre filter, matching the "> 0" checks.
        cmbCentrosProducao.Items.Add("Todos") ' Opção para exibir todos os centros de produção

        ' Construção da string de conexão
        Dim builder As New SqlConnectionStringBuilder() With {.DataSource = txtServidor.Text, .InitialCatalog = txtbancoDados.Text, .UserID = txtUsuario.Text, .Password = txtSenha.Text}
        Dim connString As String = builder.ConnectionString

        Using connection As New SqlConnection(connString)
            Try
                connection.Open()

                ' Query para buscar centros de produção distintos
                Dim query As String = "SELECT DISTINCT descricao FROM centrosprod ORDER BY descricao"

                Using command As New SqlCommand(query, connection)
                    Using reader As SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            cmbCentrosProducao.Items.Add(reader("descricao").ToString()) ' Adiciona os centros de produção ao ComboBox
                        End While
                    End Using
                End Using
            Catch ex As Exception
                MessageBox.Show("Erro ao carregar os centros de produção: " & ex.Message, "Erro", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using

        ' Seleciona a primeira opção por padrão
        cmbCentrosProducao.SelectedIndex = 0
    End Sub

    ' Função para preencher o ComboBox de estados
    Private Sub PreencherComboBoxEstados()
        cmbEstado.Items.Clear()
        cmbEstado.Items.Add("Todos") ' Adiciona uma opção para mostrar todos os estados
        ' Texts must equal the CASE labels in the query character for character, because the row
        ' filter compares DescricaoEvento with the selected text.
        cmbEstado.Items.Add("Abertura de mesa")
        cmbEstado.Items.Add("Pedido do produto")
        cmbEstado.Items.Add("Transferência de consumo no ZSRest")
        cmbEstado.Items.Add("Transferência de centro de produção (nos monitores)")
        cmbEstado.Items.Add("Mudança de quantidade do produto no ZSRest")
        cmbEstado.Items.Add("Anulação de pedido no ZSRest")
        cmbEstado.Items.Add("Pedido pronto no monitor de cozinha")
        cmbEstado.Items.Add("Pedido de conta")
        cmbEstado.Items.Add("Pagamento")
        cmbEstado.Items.Add("Pedido Entregue no monitor")
        cmbEstado.Items.Add("Anulado na cozinha")
        cmbEstado.Items.Add("Recuperado na cozinha")
        cmbEstado.Items.Add("Limpar linhas")

        ' Clear leaves the index at -1, so setting 0 always raises SelectedIndexChanged, which
        ' clears any row filter on the newly bound table.
        cmbEstado.SelectedIndex = 0 ' Seleciona "Todos" por padrão
    End Sub

    ' Evento para filtrar ao selecionar um estado no ComboBox
    Private Sub cmbEstado_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbEstado.SelectedIndexChanged
        ' Before the first load the grid has no source and the combo is still empty.
        If dgvResultados.DataSource Is Nothing Then Exit Sub ' Garante que há dados a serem filtrados

        Dim selectedFilter As String = cmbEstado.SelectedItem.ToString()

        If selectedFilter = "Todos" Then
            ' Mostra todos os dados
            DirectCast(dgvResultados.DataSource, DataTable).DefaultView.RowFilter = ""
        Else
            ' Filtra os dados com base na descrição do estado
            DirectCast(dgvResultados.DataSource, DataTable).DefaultView.RowFilter = $"DescricaoEvento = '{selectedFilter}'"
        End If
    End Sub

    ' Recarrega os dados automaticamente ao alterar o ComboBox de mesas
    Private Sub cmbMesas_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbMesas.SelectedIndexChanged
        ' Verifica se a conexão pode ser estabelecida antes de carregar os dados
        If Not String.IsNullOrEmpty(txtServidor.Text) AndAlso Not String.IsNullOrEmpty(txtbancoDados.Text) AndAlso Not String.IsNullOrEmpty(txtUsuario.Text) AndAlso Not String.IsNullOrEmpty(txtSenha.Text) Then
            ' Also reruns the settings save in btnCarregar_Click on every selection change.
            btnCarregar_Click(sender, e) ' Simula o clique no botão para carregar os dados
        End If
    End Sub

    ' Recarrega os dados ao selecionar um centro de produção no ComboBox
    Private Sub cmbCentrosProducao_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCentrosProducao.SelectedIndexChanged
        ' Verifica se a conexão pode ser estabelecida antes de carregar os dados
        If Not String.IsNullOrEmpty(txtServidor.Text) AndAlso Not String.IsNullOrEmpty(txtbancoDados.Text) AndAlso Not String.IsNullOrEmpty(txtUsuario.Text) AndAlso Not String.IsNullOrEmpty(txtSenha.Text) Then
            btnCarregar_Click(sender, e) ' Simula o clique no botão para carregar os dados
        End If
    End Sub


    ' Evento para adicionar cor de fundo à linha no DataGridView com base no estado
    Private Sub dgvResultados_RowPrePaint(sender As Object, e As DataGridViewRowPrePaintEventArgs) Handles dgvResultados.RowPrePaint
        ' Verifica se o índice da linha é válido
        If e.RowIndex < 0 Then Exit Sub

        ' Obtém o estado da linha atual
        Dim state As Integer = Convert.ToInt32(dgvResultados.Rows(e.RowIndex).Cells("Evento").Value)

        ' Define a cor com base no estado
        Select Case state
            ' Codes follow the CASE in the query. 5 and 10 share LightCyan, and 8 and 11 share
            ' LightSeaGreen.
            Case 0
                dgvResultados.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightGreen ' Estado 0
            Case 1
                dgvResultados.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightBlue ' Estado 1
            Case 2
                dgvResultados.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightYellow ' Estado 2
            Case 3
                dgvResultados.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightPink ' Estado 3
            Case 4
                dgvResultados.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightCoral ' Estado 4
            Case 5
                dgvResultados.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightCyan ' Estado 5
            Case 6
                dgvResultados.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightSalmon ' Estado 6
            Case 7
                dgvResultados.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightSkyBlue ' Estado 7
            Case 8
                dgvResultados.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightSeaGreen ' Estado 8
            Case 9
                dgvResultados.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightGoldenrodYellow ' Estado 9
            Case 10
                dgvResultados.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightCyan ' Estado 10
            Case 11
                dgvResultados.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightSeaGreen ' Estado 11
            Case 12
                dgvResultados.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightSlateGray ' Estado 12
            Case Else
                ' Codes outside 0–12 also get an empty DescricaoEvento from the query.
                dgvResultados.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.White ' Outro estado
        End Select
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtServidor.Text = My.Settings.servidor
        txtUsuario.Text = My.Settings.utilizador
        txtSenha.Text = My.Settings.password
        txtbancoDados.Text = My.Settings.bd
        txtMesa.Text = My.Settings.mesa
        ' The text boxes are filled first because both populators build their connection from
        ' them. Setting each combo's index to 0 fires its change handler, so with all four fields
        ' saved the form loads data twice on startup.
        PreencherComboBoxMesas()
        PreencherComboBoxCentrosProducao()
    End Sub

End Class

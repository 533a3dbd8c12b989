' The jobs of Form1 (../shared/JOBS.md), driven through its controls against the SQL Server
' stand-in that tests/run starts on 127.0.0.1,14330 with stubs/historico.sql.
Imports Historico_ZS
Imports Xunit

Public Class FormTests
    Implements IDisposable

    Private Const Servidor As String = "127.0.0.1,14330"
    Private Const Password As String = "segredo"
    Private ReadOnly Dia As New Date(2026, 12, 11)
    Private form As Form1
    ' Captions of the message boxes that were shown, and closed, while a step ran.
    Private ReadOnly caixas As New List(Of String)

    ' Starts Form1 as the program does, after the given connection fields were saved.
    Private Sub Abrir(Optional servidorGuardado As String = Servidor, Optional passwordGuardada As String = Password)
        Dim settings = Historico_ZS.My.MySettings.Default
        settings.servidor = servidorGuardado
        settings.utilizador = "sa"
        settings.password = passwordGuardada
        settings.bd = "zsrest"
        settings.mesa = "7"
        form = New Form1()
        Passo(Sub() form.Show())
        form.DateTimePicker1.Value = Dia
    End Sub

    ' Runs a step while a timer closes any message box that it opens.
    Private Sub Passo(acao As Action)
        Using relogio As New Timer With {.Interval = 50}
            AddHandler relogio.Tick, Sub()
                                         For Each aberta In Application.OpenForms.Cast(Of Form)().ToList()
                                             If Not TypeOf aberta Is Form1 Then
                                                 caixas.Add(aberta.Text)
                                                 aberta.Close()
                                             End If
                                         Next
                                     End Sub
            relogio.Start()
            acao()
        End Using
    End Sub

    Private Sub Escolher(combo As ComboBox, item As String)
        Passo(Sub() combo.SelectedItem = item)
    End Sub

    Private Function Linhas() As List(Of DataGridViewRow)
        Return form.dgvResultados.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).ToList()
    End Function

    Private Function Valores(coluna As String) As List(Of String)
        Return Linhas().Select(Function(r) Convert.ToString(r.Cells(coluna).Value)).ToList()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        form?.Dispose()
    End Sub

    <Fact>
    Public Sub Start_RefillsFieldsAndListsAndLoadsAtOnce()
        Abrir()
        Assert.Equal({Servidor, "sa", Password, "zsrest", "7"},
                     {form.txtServidor.Text, form.txtUsuario.Text, form.txtSenha.Text, form.txtbancoDados.Text, form.txtMesa.Text})
        Assert.Equal({"Todas", "Integração", "-1", "3", "5", "7", "12"}, form.cmbMesas.Items.Cast(Of String)())
        Assert.Equal({"Todos", "Balcão", "Bar", "Cozinha"}, form.cmbCentrosProducao.Items.Cast(Of String)())
        Assert.IsType(Of DataTable)(form.dgvResultados.DataSource)
        Assert.Empty(caixas)
    End Sub

    <Fact>
    Public Sub ObterDados_SavesFieldsAndShowsTheDay()
        Abrir()
        form.txtMesa.Text = "12"
        Passo(Sub() form.btnCarregar.PerformClick())
        Historico_ZS.My.MySettings.Default.Reload()
        Assert.Equal("12", Historico_ZS.My.MySettings.Default.mesa)
        Assert.Equal(20, Linhas().Count)
        Dim pago = Linhas().Single(Function(r) CInt(r.Cells("Evento").Value) = 8)
        Assert.Equal({"Pagamento", "Ana Silva", "ZSREST", "Caixa 1", "7", "João Pereira", "42.5"},
                     {"DescricaoEvento", "Empregado", "APP", "Nome do Posto", "Mesa", "Cliente", "Total Pago"}.Select(
                        Function(c) Convert.ToString(pago.Cells(c).Value, Globalization.CultureInfo.InvariantCulture)))
        Dim app = Linhas().First(Function(r) CInt(r.Cells("Evento").Value) = 1 AndAlso CInt(r.Cells("Mesa").Value) = 12)
        Assert.Equal({"Bacalhau à Brás", "Cozinha", "ZSRest App", "Rui Costa"},
                     {"Produto", "C. de Produção", "APP", "Empregado"}.Select(Function(c) CStr(app.Cells(c).Value)))
        Dim vazia = Linhas().Single(Function(r) CInt(r.Cells("Evento").Value) = 13)
        Assert.Equal({"", "", "ZMonitor", "", ""},
                     {"DescricaoEvento", "Produto", "Empregado", "Nome do Posto", "Cliente"}.Select(Function(c) CStr(vazia.Cells(c).Value)))
        Assert.Equal(14, form.cmbEstado.Items.Count)
        Assert.Equal("Todos", form.cmbEstado.SelectedItem)
        Assert.Empty(caixas)
    End Sub

    <Fact>
    Public Sub Duration_CountsMinuteBoundariesFromTheLatestEvent1OfTheOrderBeforeIt()
        Abrir()
        Passo(Sub() form.btnCarregar.PerformClick())
        Dim duracoes = Linhas().ToDictionary(Function(r) r.Cells("Data e Hora").Value, Function(r) r.Cells("Duração (minutos)").Value)
        ' 12:05:50 to 12:23:10; and 12:11:30 to 12:40:00, over a transfer between them.
        Assert.Equal(18, duracoes(Dia.Add(New TimeSpan(12, 23, 10))))
        Assert.Equal(29, duracoes(Dia.Add(New TimeSpan(12, 40, 0))))
        Assert.Equal(2, duracoes.Values.Where(Function(v) v IsNot DBNull.Value).Count())
        ' Order 901 asks for another product after its event 6, which still counts from 19:32.
        form.DateTimePicker1.Value = New Date(2026, 12, 10)
        Passo(Sub() form.btnCarregar.PerformClick())
        Assert.Equal({"", "", "4", ""}, Valores("Duração (minutos)"))
    End Sub

    <Fact>
    Public Sub TableFilter_ShowsOneTableOrAllAgain()
        Abrir()
        Escolher(form.cmbMesas, "12")
        Assert.Equal(Enumerable.Repeat("12", 7), Valores("Mesa"))
        Escolher(form.cmbMesas, "Todas")
        Assert.Equal(20, Linhas().Count)
    End Sub

    <Fact>
    Public Sub CentreFilter_ShowsOnlyThatOriginCentre()
        Abrir()
        Escolher(form.cmbCentrosProducao, "Balcão")
        Assert.Equal(Enumerable.Repeat("Balcão", 3), Valores("C. de Produção"))
    End Sub

    <Fact>
    Public Sub IntegracaoFilter_TakesTablesStartingWithMinus_AndCombinesWithCentre()
        Abrir()
        Escolher(form.cmbMesas, "Integração")
        Assert.Equal({"-1", "-1"}, Valores("Mesa"))
        Escolher(form.cmbCentrosProducao, "Bar")
        Assert.Equal({"Café"}, Valores("Produto"))
    End Sub

    <Fact>
    Public Sub SingleTableFilter_CombinesWithCentre_AndKeepsTheDuration()
        Abrir()
        Escolher(form.cmbCentrosProducao, "Cozinha")
        Escolher(form.cmbMesas, "5")
        Assert.Equal({"1", "6", "9", "2"}, Valores("Evento"))
        Assert.Equal({"", "18", "", ""}, Valores("Duração (minutos)"))
    End Sub

    <Fact>
    Public Sub EventFilter_ShowsOneEventOrAllAgain()
        Abrir()
        Passo(Sub() form.btnCarregar.PerformClick())
        Escolher(form.cmbEstado, "Pedido pronto no monitor de cozinha")
        Assert.Equal({"6", "6"}, Valores("Evento"))
        Escolher(form.cmbEstado, "Todos")
        Assert.Equal(20, Linhas().Count)
    End Sub

    <Fact>
    Public Sub RowColours_FollowTheEventCode()
        Abrir()
        Passo(Sub() form.btnCarregar.PerformClick())
        form.dgvResultados.Refresh()
        Dim cores = {Color.LightGreen, Color.LightBlue, Color.LightYellow, Color.LightPink, Color.LightCoral, Color.LightCyan,
                     Color.LightSalmon, Color.LightSkyBlue, Color.LightSeaGreen, Color.LightGoldenrodYellow, Color.LightCyan,
                     Color.LightSeaGreen, Color.LightSlateGray}
        For Each linha In Linhas()
            Dim evento = CInt(linha.Cells("Evento").Value)
            Assert.Equal(If(evento <= 12, cores(evento), Color.White), linha.DefaultCellStyle.BackColor)
        Next
    End Sub

    <Fact>
    Public Sub EmptyField_IsRefusedWithAviso_AndTheGridKeepsItsRows()
        Abrir()
        Passo(Sub() form.btnCarregar.PerformClick())
        form.txtSenha.Text = ""
        Passo(Sub() form.btnCarregar.PerformClick())
        Assert.Equal({"Aviso"}, caixas)
        Assert.Equal(20, Linhas().Count)
    End Sub

    <Fact>
    Public Sub WrongPassword_ReportsErro_AndTheGridKeepsItsRows()
        Abrir()
        Passo(Sub() form.btnCarregar.PerformClick())
        form.txtSenha.Text = "errada"
        Passo(Sub() form.btnCarregar.PerformClick())
        Assert.Equal({"Erro"}, caixas)
        Assert.Equal(20, Linhas().Count)
    End Sub

    <Fact>
    Public Sub AbsentServer_ReportsErroForTablesCentresAndData()
        Abrir(servidorGuardado:="127.0.0.1,1")
        Assert.Equal({"Todas", "Integração"}, form.cmbMesas.Items.Cast(Of String)())
        Assert.Equal({"Todos"}, form.cmbCentrosProducao.Items.Cast(Of String)())
        Assert.Equal(4, caixas.Count)
        Assert.All(caixas, Sub(c) Assert.Equal("Erro", c))
    End Sub
End Class

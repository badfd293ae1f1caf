Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados
Imports JaltaRio_Classe_Dados

''' <summary>
''' Report of what the cost centres consumed: the accounts to pay of a branch (all when none) charged to a cost
''' centre, of the centre or of the centres of the department chosen, whose issue, due or payment date (Filtrado)
''' falls in the period; each account (Analítico) or the total of each centre (Sintético). A report of the
''' Corporate editions: refused (Campo_Corporate) when the licence does not grant them.
''' </summary>
Public Class Classe_Centro_De_Custo_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Const Por_Emissao As String = "Emissão"
    Public Const Por_Vencimento As String = "Vencimento"
    Public Const Por_Pagamento As String = "Pagamento"
    Public Const Sintetico As String = "Sintético"
    Public Const Analitico As String = "Analítico"

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler


    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Departamento As New Detalhes_Sub_Tabela(Of Departamentos)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Centro_Custo As New Detalhes_Sub_Tabela(Of Centro_Custo)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Lista_Filtrado As String() = {Por_Emissao, Por_Vencimento, Por_Pagamento}
    Public ReadOnly Property Lista_Tipo As String() = {Sintetico, Analitico}
    Public Property Filtrado As String = Por_Pagamento
    Public Property Tipo As String = Sintetico

    ''' <summary>The lines of the last search.</summary>
    Public Property Linhas As New List(Of Linha_Centro_De_Custo)

    Private Shared Function Ordem_De(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    Public Sub Validar()
        If Not Ambiente.Seguranca.Habilita_Corporate Then Throw New Campo_Corporate("Filial", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
        Validar_Periodo()
        If Not Lista_Filtrado.Contains(Filtrado) Then Throw New Campo_Obrigatorio_Branco("Filtrar por", "Escolha a data pela qual filtrar.")
        If Not Lista_Tipo.Contains(Tipo) Then Throw New Campo_Obrigatorio_Branco("Tipo", "Escolha o tipo do relatório.")
    End Sub

    ''' <summary>The accounts, each one or summed by centre (the largest first) as Tipo asks.</summary>
    Public Shared Function Montar_Linhas(Contas As IEnumerable(Of Linha_Centro_De_Custo), Tipo As String) As List(Of Linha_Centro_De_Custo)
        If Tipo = Analitico Then Return Contas.OrderBy(Function(C) C.Centro_Custo).ThenBy(Function(C) C.Data).ToList()
        Return (From C In Contas
                Group C By C.Centro_Custo Into Do_Centro = Group
                Select New Linha_Centro_De_Custo With {.Centro_Custo = Centro_Custo, .Contas = Do_Centro.Count(), .Valor = Do_Centro.Sum(Function(X) X.Valor)}).
               OrderByDescending(Function(L) L.Valor).ToList()
    End Function

    Private Function Ler() As List(Of Linha_Centro_De_Custo)
        Dim Filial = Ordem_De(Detalhe_Filial), Centro = Ordem_De(Detalhe_Centro_Custo), Departamento = Ordem_De(Detalhe_Departamento)
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Pagar = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Pagar)
        Dim Campo = Filtrado
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Do_Departamento = Contexto.Set(Of View_Centro_Custo_Departamento)().Where(Function(D) D.Ordem_Departamento = Departamento).Select(Function(D) D.Ordem_Centro_Custo)
            Dim Contas = From C In Contexto.Set(Of Financeiro_Contas)().AsNoTracking()
                         Join CC In Contexto.Set(Of Centro_Custo)() On C.Ordem_Centro_Custo Equals CC.Ordem
                         Where C.Pagar_Receber = Pagar AndAlso (Filial = 0 OrElse C.Ordem_Filial = Filial) AndAlso (Centro = 0 OrElse C.Ordem_Centro_Custo = Centro) AndAlso
                               (Departamento = 0 OrElse Do_Departamento.Contains(C.Ordem_Centro_Custo))
                         Select C, CC
            If Campo = Por_Emissao Then
                Contas = Contas.Where(Function(X) X.C.Data_Emissao >= Inicio AndAlso X.C.Data_Emissao < Fim)
            ElseIf Campo = Por_Vencimento Then
                Contas = Contas.Where(Function(X) X.C.Data_Vencimento >= Inicio AndAlso X.C.Data_Vencimento < Fim)
            Else
                Contas = Contas.Where(Function(X) X.C.Data_Pagamento >= Inicio AndAlso X.C.Data_Pagamento < Fim)
            End If
            Return Contas.ToList().Select(Function(X) New Linha_Centro_De_Custo With {
                .Centro_Custo = X.CC.Codigo & " - " & X.CC.Nome, .Descricao = X.C.Descricao,
                .Data = If(Campo = Por_Emissao, X.C.Data_Emissao, If(Campo = Por_Vencimento, X.C.Data_Vencimento, X.C.Data_Pagamento)),
                .Valor = If(Campo = Por_Pagamento, X.C.Valor_Pago, X.C.Valor_Total)}).ToList()
        End Using
    End Function

    ''' <summary>Validates the filters and reads the accounts; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Centros_De_Custo()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Linhas = Montar_Linhas(Ler(), Tipo)
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the lines read.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Consumo por Centro de Custo")
        If Tipo = Analitico Then
            Layout.Campo_Grupo = "Centro_Custo"
            Layout.Titulo_Grupo = "Centro de Custo: "
            Layout.Coluna("Data", Filtrado, "dd/MM/yyyy").Coluna("Descricao", "Descrição").Coluna("Valor", "Valor", "N2", True)
        Else
            Layout.Coluna("Centro_Custo", "Centro de Custo").Coluna("Contas", "Contas", "N0", True).Coluna("Valor", "Valor", "N2", True)
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Cabecalho.Add(New Campo_Relatorio(Filtrado) With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Departamento", Detalhe_Departamento.Valor_Detalhe)
        Layout.Filtro("Centro de Custo", Detalhe_Centro_Custo.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class

Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the cheques received (receivable accounts of the cheque kinds) issued (or due, Data_Considerar) in a period,
''' of the branch (required) and, when chosen, of the cash register, the seller, the customer and the situations ticked
''' (Situacoes), in the order chosen (Ordem) within their group, grouped by customer, seller,
''' cash register or day of issue (the grouping other than by customer and the cash register filter in the
''' Corporate edition only). Pesquisar_Cheques reads them and raises Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Cheques_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Enum Agrupamentos
        Cliente
        Vendedor
        Caixa
        Data_Emissao
    End Enum

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Caixa As New Detalhes_Sub_Tabela(Of Caixas)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Lista_Agrupamentos As Agrupamentos() = {Agrupamentos.Cliente, Agrupamentos.Vendedor, Agrupamentos.Caixa, Agrupamentos.Data_Emissao}
    Public Property Agrupamento As Agrupamentos = Agrupamentos.Cliente

    ''' <summary>The date the period is of, and the order of the cheques within their group.</summary>
    Public ReadOnly Property Lista_Data_Considerar As String() = {"Emissão", "Vencimento"}
    Public Property Data_Considerar As String = "Emissão"
    Public ReadOnly Property Lista_Ordem As String() = {"Emissão", "Vencimento", "Número", "Valor"}
    Public Property Ordem As String = "Emissão"

    ''' <summary>The situations ticked (every cheque when none): open, returned, passed on (settled by a payment), received
    ''' (settled otherwise), in custody, discounted and still open at the bank, discounted and settled, cancelled,
    ''' deposited, renegotiated.</summary>
    Public Property Em_Aberto As Boolean
    Public Property Devolvido As Boolean
    Public Property Repassado As Boolean
    Public Property Recebido As Boolean
    Public Property Custodiado As Boolean
    Public Property Descontado As Boolean
    Public Property Descontado_Baixado As Boolean
    Public Property Cancelado As Boolean
    Public Property Depositados As Boolean
    Public Property Renegociado As Boolean

    ''' <summary>The cheques of the situations ticked (all when none); Registros: the settlements, which tell a cheque passed on in a payment from one received.</summary>
    Public Function Filtrar_Situacoes(Contas As IQueryable(Of Financeiro_Contas), Registros As IQueryable(Of Financeiro_Formas_Recebimento_Pagamento_v2)) As IQueryable(Of Financeiro_Contas)
        If Not (Em_Aberto OrElse Devolvido OrElse Repassado OrElse Recebido OrElse Custodiado OrElse Descontado OrElse Descontado_Baixado OrElse Cancelado OrElse
                Depositados OrElse Renegociado) Then Return Contas
        Dim C_ = Function(S As Situacao_Conta) Classe_Financeiro_Contas_Filtros_v2.Codigo(S)
        Dim Codigos As New List(Of String)
        If Em_Aberto Then Codigos.Add(C_(Situacao_Conta.Em_Aberto))
        If Devolvido Then Codigos.Add(C_(Situacao_Conta.Devolvido))
        If Custodiado Then Codigos.Add(C_(Situacao_Conta.EM_CUSTODIA))
        If Cancelado Then Codigos.AddRange({C_(Situacao_Conta.Cancelada), C_(Situacao_Conta.Cancelado)})
        If Depositados Then Codigos.Add(C_(Situacao_Conta.Depositada))
        Dim Efetivada = C_(Situacao_Conta.Efetivada), Pagar = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Pagar)
        Dim Com_Repassados = Repassado, Com_Recebidos = Recebido, Com_Renegociados = Renegociado
        ' A discounted cheque is open until its write-off gives it the date its debtor paid the bank.
        Dim Descontada = C_(Situacao_Conta.DESCONTADO), Com_Descontados = Descontado, Com_Baixados = Descontado_Baixado
        Return Contas.Where(Function(C) Codigos.Contains(C.Situacao) OrElse (Com_Renegociados AndAlso If(C.Ordem_Renegociado_Agrupado, 0) <> 0) OrElse
                                        (C.Situacao = Descontada AndAlso If(C.Data_Pagamento.HasValue, Com_Baixados, Com_Descontados)) OrElse
                                        (C.Situacao = Efetivada AndAlso
                                         If(Registros.Any(Function(R) R.Ordem = C.Ordem_Formas_Recebimento_Pagamento AndAlso R.Pagar_Receber = Pagar), Com_Repassados, Com_Recebidos)))
    End Function

    ''' <summary>The cheques read by the last search, by group and issue.</summary>
    Public Property Lista As New List(Of Linha_Cheque_Relatorio)


    ''' <summary>Dates and branch required; the grouping other than by customer and the cash register refused (Campo_Corporate) outside the Corporate edition.</summary>
    Private Sub Validar()
        Validar_Periodo()
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            If Agrupamento <> Agrupamentos.Cliente Then Throw New Campo_Corporate("Agrupamento", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
            If Chave_Filtro(Detalhe_Caixa) <> 0 Then Throw New Campo_Corporate("Caixa", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate)
        End If
    End Sub

    ''' <summary>Reads the cheques of the filters (Lista); Pesquisa_Concluida follows (with the error, if any).</summary>
    Public Sub Pesquisar_Cheques()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
            Dim Cheques = Classe_Financeiro_Contas_Filtros_v2.Codigos_Cheque()
            Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
            Dim Filial = Chave_Filtro(Detalhe_Filial), Caixa = Chave_Filtro(Detalhe_Caixa), Vendedor = Chave_Filtro(Detalhe_Vendedor), Cliente = Chave_Filtro(Detalhe_Cli_For)
            Dim Por_Vencimento = Data_Considerar = "Vencimento"
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Lidos = (From C In Filtrar_Situacoes(Contexto.Set(Of Financeiro_Contas)().AsNoTracking(), Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)())
                             Join P In Contexto.Set(Of Cli_For)() On C.Ordem_Cli_For Equals P.Ordem
                             Let Data = If(Por_Vencimento, C.Data_Vencimento, C.Data_Emissao)
                             Where C.Pagar_Receber = Receber AndAlso Cheques.Contains(C.Tipo) AndAlso C.Ordem_Filial = Filial AndAlso
                                   Data >= Inicio AndAlso Data < Fim AndAlso
                                   (Caixa = 0 OrElse C.Ordem_Caixa = Caixa) AndAlso (Vendedor = 0 OrElse C.Ordem_Vendedor1 = Vendedor) AndAlso
                                   (Cliente = 0 OrElse C.Ordem_Cli_For = Cliente)
                             Select Codigo = P.Codigo, P.Nome, C.Cheque_Numero, C.Data_Emissao, C.Data_Vencimento, C.Situacao, C.Valor_Total,
                                    C.Ordem_Vendedor1, C.Ordem_Caixa).ToList()
                Dim Ordens_Vendedores = Lidos.Select(Function(L) L.Ordem_Vendedor1).Distinct().ToList()
                Dim Vendedores = Contexto.Set(Of Funcionarios)().AsNoTracking().Where(Function(F) Ordens_Vendedores.Contains(F.Ordem)).
                    ToDictionary(Function(F) F.Ordem, Function(F) F.Codigo & " - " & F.Apelido)
                Dim Caixas_Lidos = Contexto.Set(Of Caixas)().AsNoTracking().Where(Function(X) X.Ordem_Filial = Filial).
                    ToDictionary(Function(X) X.Ordem, Function(X) X.Codigo & " - " & X.Nome)
                Lista = Lidos.Select(Function(L) New Linha_Cheque_Relatorio With {
                                         .Grupo = Grupo_Do_Cheque(Agrupamento, L.Codigo & " - " & L.Nome,
                                                                  If(Vendedores.ContainsKey(L.Ordem_Vendedor1), Vendedores(L.Ordem_Vendedor1), ""),
                                                                  If(Caixas_Lidos.ContainsKey(L.Ordem_Caixa), Caixas_Lidos(L.Ordem_Caixa), ""), L.Data_Emissao),
                                         .Cliente = L.Codigo & " - " & L.Nome, .Numero = L.Cheque_Numero, .Data_Emissao = L.Data_Emissao,
                                         .Data_Vencimento = L.Data_Vencimento, .Situacao = L.Situacao, .Valor_Total = L.Valor_Total}).
                             OrderBy(Function(L) If(Agrupamento = Agrupamentos.Data_Emissao, "", L.Grupo)).
                             ThenBy(Function(L) If(Ordem = "Vencimento", L.Data_Vencimento, If(Ordem = "Emissão", L.Data_Emissao, Nothing))).
                             ThenBy(Function(L) If(Ordem = "Número", L.Numero, "")).ThenByDescending(Function(L) If(Ordem = "Valor", L.Valor_Total, 0D)).
                             ThenBy(Function(L) L.Data_Emissao).ThenBy(Function(L) L.Numero).ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>The group a cheque is printed under: its customer, seller, cash register or day of issue.</summary>
    Public Shared Function Grupo_Do_Cheque(Agrupamento As Agrupamentos, Cliente As String, Vendedor As String, Caixa As String, Emissao As Date?) As String
        Select Case Agrupamento
            Case Agrupamentos.Vendedor : Return If(String.IsNullOrEmpty(Vendedor), "Sem vendedor", Vendedor)
            Case Agrupamentos.Caixa : Return If(String.IsNullOrEmpty(Caixa), "Sem caixa", Caixa)
            Case Agrupamentos.Data_Emissao : Return If(Emissao.HasValue, Emissao.Value.ToString("dd/MM/yyyy"), "")
            Case Else : Return Cliente
        End Select
    End Function

    ''' <summary>Prints the cheques read under their group, with the total of each.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Cheques por Emissão - " & JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Agrupamento))
        Layout.Campo_Grupo = "Grupo"
        Layout.Titulo_Grupo = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Agrupamento) & ": "
        Layout.Coluna("Numero", "Cheque").Coluna("Data_Emissao", "Emissão", "dd/MM/yyyy").Coluna("Data_Vencimento", "Vencimento", "dd/MM/yyyy")
        If Agrupamento <> Agrupamentos.Cliente Then Layout.Coluna("Cliente", "Cliente")
        Layout.Coluna("Situacao", "Situação").Coluna("Valor_Total", "Valor", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período (" & Data_Considerar & ")") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Caixa", Detalhe_Caixa.Valor_Detalhe)
        Layout.Filtro("Vendedor", Detalhe_Vendedor.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Cli_For.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class

Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The accounts sent to a bank (the supplier in Detalhe_Cli_For, on the bank account Detalhe_Conta_Bancaria) in
''' custody or discount: the bank's charges (Valor_Taxa_Reais) become a payable to it on the plan of accounts
''' Detalhe_Plano_Contas3_Conta_Pagar. Tipo_Acao is the group of accounts worked on (Tipos_De_Conta_Grupo code).
''' </summary>
Public Class Classe_Financeiro_Contas_Manutencao_Desconto_Custodia_v2
    Inherits Classe_Financeiro_Contas_Manutencao_v2

    Public ReadOnly Property Detalhe_Plano_Contas3_Conta_Pagar As New Detalhes_Sub_Tabela(Of Plano_Contas3, Financeiro_Contas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public Property Tipo_Acao As Integer
    ''' <summary>The value of the accounts sent.</summary>
    Public Property Valor_Total As Decimal

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Tipo_RecPag, Tela_Origem)
    End Sub

    Private _Configuracoes_Manutencao_Desconto_Custodia As Classe_Financeiro_Contas_Configuracoes_v2

    ''' <summary>The settings of the discount and custody of cheques (the largest discount rate, the account of the charges), read on first use.</summary>
    Public ReadOnly Property Configuracoes_Manutencao_Desconto_Custodia As Classe_Financeiro_Contas_Configuracoes_v2
        Get
            If _Configuracoes_Manutencao_Desconto_Custodia Is Nothing Then _Configuracoes_Manutencao_Desconto_Custodia = Ler_Configuracoes(Pagar_Receber.Pagar, Tela_De_Origem.Custodia)
            Return _Configuracoes_Manutencao_Desconto_Custodia
        End Get
    End Property

    Protected Shared Function Ordem(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>True when every account chosen is open or returned (Situacao as Financeiro_Contas holds it), the accounts a bank takes.</summary>
    Public Shared Function Abertas_Ou_Devolvidas(Contas As IEnumerable(Of IFinanceiro_Contas)) As Boolean
        Dim Situacoes = {Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto), Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Devolvido)}
        Return Contas.All(Function(C) Situacoes.Contains(C.Situacao))
    End Function

    ''' <summary>
    ''' Raises the exception of the first thing missing: the bank (Fornecedor), its account (Conta Bancária), charges
    ''' not below zero nor above the value sent (Taxa), the plan of accounts of the charges when there are charges.
    ''' </summary>
    Public Sub Validar_Dados()
        If Ordem(Detalhe_Cli_For) = 0 Then Throw New Campo_Obrigatorio_Branco("Fornecedor")
        If Ordem(Detalhe_Conta_Bancaria) = 0 Then Throw New Campo_Obrigatorio_Branco("Conta Bancária")
        If Valor_Taxa_Reais < 0 OrElse (Valor_Total > 0 AndAlso Valor_Taxa_Reais > Valor_Total) Then
            Throw New Campo_Incorreto("Taxa", "As tarifas devem estar entre zero e o valor das contas.")
        End If
        If Valor_Taxa_Reais > 0 AndAlso Ordem(Detalhe_Plano_Contas3_Conta_Pagar) = 0 Then Throw New Campo_Obrigatorio_Branco("Plano 3")
    End Sub

    ''' <summary>
    ''' Sends the accounts given to the bank: each takes the situation Situacao, the bank as its custody/discount
    ''' supplier and the bank account; the charges become a payable to the bank due on Data_Quitacao. With Formas (what
    ''' the bank pays, typed on the payment screen, the charges taken off as its discount; checked by Confirmar_Recebimento)
    ''' its settlement is written instead, with what it takes and gives besides its forms (Gravar_Lancamentos: the bank
    ''' entry of the amount paid into the bank account), and the charges are not owed again. One transaction.
    ''' </summary>
    Protected Function Enviar_Ao_Banco(Contas As IEnumerable, Situacao As Situacao_Conta, Descricao_Tarifa As String,
                                       Optional Formas As Classe_Formas_Recebimento_Pagamento_v2 = Nothing) As Task(Of Boolean)
        Dim Ordens = Contas.Cast(Of IFinanceiro_Contas)().Select(Function(C) C.Ordem).ToList()
        Valor_Total = Contas.Cast(Of IFinanceiro_Contas)().Sum(Function(C) C.Valor_Total)
        Validar_Dados()
        If Formas IsNot Nothing Then Formas.Confirmar_Recebimento(True)
        Dim Fornecedor = Ordem(Detalhe_Cli_For)
        Dim Data = If(Data_Quitacao, Date.Today)
        Return Task.Run(
            Function()
                Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID), Transacao = Contexto.Database.BeginTransaction()
                    Dim Enviadas = Contexto.Set(Of Financeiro_Contas)().Where(Function(C) Ordens.Contains(C.Ordem)).ToList()
                    If Enviadas.Count = 0 Then Return False
                    Dim Tarifa = Enviar_Contas(Enviadas, Situacao, Data, Descricao_Tarifa, Formas IsNot Nothing)
                    If Tarifa IsNot Nothing Then Contexto.Set(Of Financeiro_Contas)().Add(Tarifa)
                    Contexto.SaveChanges()
                    If Formas IsNot Nothing Then
                        If Formas.Linha.Ordem_Cli_For = 0 Then Formas.Linha.Ordem_Cli_For = Fornecedor
                        Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().Add(Formas.Linha)
                        Contexto.SaveChanges()
                        Formas.Gravar_Lancamentos(Contexto, Fornecedor, Enviadas(0).Ordem_Filial, Data, If(Descricao_Historico, Descricao_Tarifa))
                    End If
                    Transacao.Commit()
                End Using
                Return True
            End Function)
    End Function

    ''' <summary>
    ''' The accounts sent (Enviadas) take the situation Situacao, the bank chosen (Detalhe_Cli_For) as their custody or
    ''' discount supplier and its account (Detalhe_Conta_Bancaria). Returns the payable of the bank's charges
    ''' (Valor_Taxa_Reais, on the plan Detalhe_Plano_Contas3_Conta_Pagar, due on Data), or Nothing without charges or when
    ''' the bank took them off what it paid (Taxa_Descontada_Do_Pagamento), so they are not owed twice.
    ''' </summary>
    Public Function Enviar_Contas(Enviadas As IList(Of Financeiro_Contas), Situacao As Situacao_Conta, Data As Date, Descricao_Tarifa As String,
                                  Taxa_Descontada_Do_Pagamento As Boolean) As Financeiro_Contas
        Dim Fornecedor = Ordem(Detalhe_Cli_For), Conta_Bancaria = Ordem(Detalhe_Conta_Bancaria)
        For Each Conta In Enviadas
            Conta.Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao)
            Conta.Ordem_Fornecedor_Custodia_Desconto = Fornecedor
            Conta.Ordem_Conta_Bancaria = Conta_Bancaria
        Next
        If Valor_Taxa_Reais <= 0 OrElse Taxa_Descontada_Do_Pagamento Then Return Nothing
        Return New Financeiro_Contas With {
            .Pagar_Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Pagar), .Tipo = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Carteira),
            .Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto), .Descricao = If(Descricao_Historico, Descricao_Tarifa),
            .Ordem_Cli_For = Fornecedor, .Ordem_Conta_Bancaria = Conta_Bancaria, .Ordem_Plano_Contas3 = Ordem(Detalhe_Plano_Contas3_Conta_Pagar),
            .Ordem_Filial = Enviadas(0).Ordem_Filial, .Data_Emissao = Data, .Data_Vencimento = Data,
            .Valor_Base = Valor_Taxa_Reais, .Valor_Total = Valor_Taxa_Reais, .Tela_Origem = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tela_Origem)}
    End Function

End Class

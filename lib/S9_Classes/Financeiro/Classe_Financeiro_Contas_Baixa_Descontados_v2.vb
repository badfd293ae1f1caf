Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The settlement of discounted cheques and invoices (screen Tela_Minha_Lista_Baixa_Descontados): the accounts
''' receivable discounted at a bank (Aberto_Descontado, the DESCONTADO the discount leaves) whose debtors paid the bank
''' are written off, paid in full on the date of receipt (Data_Quitacao) under the plan of accounts chosen
''' (Detalhe_Plano_Contas). Linha holds the value of the accounts chosen (Valor_Base) for the screen to show.
''' </summary>
Public Class Classe_Financeiro_Contas_Baixa_Descontados_v2
    Inherits Classe_Financeiro_Contas_Manutencao_v2

    Public ReadOnly Property Detalhe_Plano_Contas As New Detalhes_Sub_Tabela(Of Plano_Contas3, Financeiro_Contas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Sub New()
        MyBase.New(Pagar_Receber.Receber, Tela_De_Origem.Custodia)
        Nova_Linha()
    End Sub

    ''' <summary>
    ''' Writes off the accounts given that are discounted and not written off yet (no payment date): each stays
    ''' DESCONTADO, paid in full on Data_Quitacao, with the plan of accounts chosen. The date of receipt and the plan are
    ''' required. One save.
    ''' </summary>
    Public Sub Gravar_Baixa_Descontados(Contas As IEnumerable)
        If Not Data_Quitacao.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Recebimento")
        Dim Plano = If(Detalhe_Plano_Contas.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe_Plano_Contas.Valor_Salvar), 0, CInt(Detalhe_Plano_Contas.Valor_Salvar))
        If Plano = 0 Then Throw New Campo_Obrigatorio_Branco("Plano de Contas 3")

        Dim Ordens = Contas.Cast(Of IFinanceiro_Contas)().Select(Function(C) C.Ordem).ToList()
        If Ordens.Count = 0 Then Exit Sub
        Dim Aberto_Descontado = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Aberto_Descontado)
        Dim Data = Data_Quitacao.Value

        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            For Each Conta In Contexto.Set(Of Financeiro_Contas)().Where(Function(C) Ordens.Contains(C.Ordem) AndAlso C.Situacao = Aberto_Descontado AndAlso Not C.Data_Pagamento.HasValue).ToList()
                Conta.Data_Pagamento = Data
                Conta.Valor_Pago = Conta.Valor_Total
                Conta.Ordem_Plano_Contas3 = Plano
            Next
            Contexto.SaveChanges()
        End Using
    End Sub

End Class

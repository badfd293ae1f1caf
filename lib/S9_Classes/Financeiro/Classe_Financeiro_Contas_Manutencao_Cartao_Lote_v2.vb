Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The card slips to receive joined in one lot (screen Tela_Financeiro_Minha_Lista_Junta_Lote): the card accounts
''' searched by the accounts filters, and the lot (Nome_Lote) the slips the user put in the list are joined in: one
''' account to receive of the card administrator with their gross and fee totals (Juntar_Lote).
''' </summary>
Public Class Classe_Financeiro_Contas_Manutencao_Cartao_Lote_v2
    Inherits Classe_Financeiro_Contas_v2

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Tipo_RecPag, Tela_Origem)
    End Sub

    ''' <summary>The name of the lot the slips are joined in (up to 20 characters).</summary>
    Public Property Nome_Lote As String

    ''' <summary>
    ''' Joins the card slips given (IFinanceiro_Contas) in the lot Nome_Lote: their open accounts of a card administrator
    ''' become one account of the lot (Juntar_Lote), in one save. True when some slip was joined.
    ''' </summary>
    Public Function Executar_Acao(Contas As IEnumerable) As Task(Of Boolean)
        If String.IsNullOrWhiteSpace(Nome_Lote) Then Throw New Campo_Obrigatorio_Branco("Lote")
        If Nome_Lote.Trim().Length > 20 Then Throw New Campo_Incorreto("Lote", "O nome do lote tem no máximo 20 caracteres.")
        Dim Ordens = Contas.Cast(Of IFinanceiro_Contas)().Select(Function(C) C.Ordem).ToList()
        If Ordens.Count = 0 Then Throw New Campo_Incorreto("Cartões", "Selecione ao menos um cartão para juntar no lote.")
        Dim Lote = Nome_Lote.Trim()
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Origem = Tela_Origem
        Return Task.Run(
            Function()
                Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                    Dim Juntas = Contexto.Set(Of Financeiro_Contas)().
                        Where(Function(C) Ordens.Contains(C.Ordem) AndAlso C.Situacao = Aberto AndAlso C.Ordem_Administradora_Cartao <> 0).ToList()
                    If Juntas.Count = 0 Then Return False
                    Dim Conta_Lote = Juntar_Lote(Juntas, Lote, Date.Today, Origem)
                    Contexto.Set(Of Financeiro_Contas)().Add(Conta_Lote)
                    Contexto.SaveChanges()
                    For Each Conta In Juntas
                        Conta.Ordem_Renegociado_Agrupado = Conta_Lote.Ordem
                    Next
                    Contexto.SaveChanges()
                End Using
                Return True
            End Function)
    End Function

    ''' <summary>
    ''' The account of the lot Lote of the open card slips given, all of one card administrator: to receive from it, due
    ''' when the last slip falls due, of their gross value (Valor_Total) and with their fees (Valor_Taxa). The slips keep
    ''' the lot and leave as received on Data, grouped under the lot's account once it is written.
    ''' </summary>
    Public Shared Function Juntar_Lote(Cartoes As IList(Of Financeiro_Contas), Lote As String, Data As Date, Origem As Tela_De_Origem) As Financeiro_Contas
        If Cartoes.Select(Function(C) C.Ordem_Administradora_Cartao).Distinct().Count() > 1 Then
            Throw New Campo_Incorreto("Cartões", "Os cartões de um lote são de uma só administradora.")
        End If
        Dim Primeiro = Cartoes(0)
        Dim Conta_Lote As New Financeiro_Contas With {
            .Pagar_Receber = Primeiro.Pagar_Receber, .Tipo = Primeiro.Tipo, .Tipo_Conta = Primeiro.Tipo_Conta,
            .Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto), .Tela_Origem = Classe_Financeiro_Contas_Filtros_v2.Codigo(Origem),
            .Ordem_Filial = Primeiro.Ordem_Filial, .Ordem_Administradora_Cartao = Primeiro.Ordem_Administradora_Cartao,
            .Ordem_Cli_For = Primeiro.Ordem_Cli_For, .Ordem_Plano_Contas3 = Primeiro.Ordem_Plano_Contas3,
            .Ordem_Conta_Bancaria = Primeiro.Ordem_Conta_Bancaria, .Ordem_Caixa = Primeiro.Ordem_Caixa,
            .Data_Emissao = Data, .Data_Vencimento = Cartoes.Max(Function(C) If(C.Data_Vencimento, Data)),
            .Descricao = "Lote de cartões " & Lote, .Lote_Cartao = Lote,
            .Valor_Base = Cartoes.Sum(Function(C) C.Valor_Total), .Valor_Total = Cartoes.Sum(Function(C) C.Valor_Total),
            .Valor_Taxa = Cartoes.Sum(Function(C) C.Valor_Taxa)}
        For Each Cartao In Cartoes
            Cartao.Lote_Cartao = Lote
            Cartao.Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada)
            Cartao.Valor_Pago = Cartao.Valor_Total
            Cartao.Valor_Total_Cobrado = Cartao.Valor_Total
            Cartao.Data_Pagamento = Data
        Next
        Return Conta_Lote
    End Function

End Class

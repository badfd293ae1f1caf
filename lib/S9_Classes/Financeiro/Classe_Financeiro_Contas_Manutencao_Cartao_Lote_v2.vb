Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The card slips to receive joined in one lot (screen Tela_Financeiro_Minha_Lista_Junta_Lote): the card accounts
''' searched by the accounts filters, and the lot (Nome_Lote) given to those the user put in the list.
''' </summary>
Public Class Classe_Financeiro_Contas_Manutencao_Cartao_Lote_v2
    Inherits Classe_Financeiro_Contas_v2

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Tipo_RecPag, Tela_Origem)
    End Sub

    ''' <summary>The name of the lot the slips are joined in (up to 20 characters).</summary>
    Public Property Nome_Lote As String

    ''' <summary>
    ''' Joins the card slips given (IFinanceiro_Contas) in the lot Nome_Lote: each open account of them of a card administrator keeps it
    ''' (Lote_Cartao). One save; true when some slip was joined.
    ''' </summary>
    Public Function Executar_Acao(Contas As IEnumerable) As Task(Of Boolean)
        If String.IsNullOrWhiteSpace(Nome_Lote) Then Throw New Campo_Obrigatorio_Branco("Lote")
        If Nome_Lote.Trim().Length > 20 Then Throw New Campo_Incorreto("Lote", "O nome do lote tem no máximo 20 caracteres.")
        Dim Ordens = Contas.Cast(Of IFinanceiro_Contas)().Select(Function(C) C.Ordem).ToList()
        If Ordens.Count = 0 Then Throw New Campo_Incorreto("Cartões", "Selecione ao menos um cartão para juntar no lote.")
        Dim Lote = Nome_Lote.Trim()
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Return Task.Run(
            Function()
                Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                    Dim Juntas = Contexto.Set(Of Financeiro_Contas)().
                        Where(Function(C) Ordens.Contains(C.Ordem) AndAlso C.Situacao = Aberto AndAlso C.Ordem_Administradora_Cartao <> 0).ToList()
                    If Juntas.Count = 0 Then Return False
                    For Each Conta In Juntas
                        Conta.Lote_Cartao = Lote
                    Next
                    Contexto.SaveChanges()
                End Using
                Return True
            End Function)
    End Function

End Class

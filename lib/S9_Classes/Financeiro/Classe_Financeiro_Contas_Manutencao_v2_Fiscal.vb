Imports S9_Ambiente.Enumerador.Financeiro

''' <summary>
''' The receivables maintenance of the fiscal screens: the accounts are settled as in the maintenance; the
''' card payment (TEF) asks the screen through the TEF_* events.
''' </summary>
Public Class Classe_Financeiro_Contas_Manutencao_v2_Fiscal
    Inherits Classe_Financeiro_Contas_Manutencao_v2

    ''' <summary>The card network asks the operator to confirm a message.</summary>
    Public Event TEF_Confirmar_Acao_Usuario(Mensagem As String)
    ''' <summary>The card receipt failed to print: the screen says whether to try again.</summary>
    Public Event TEF_Tentar_Novamente_Impressao(ByRef Continuar As Boolean)
    ''' <summary>A status line of the card transaction.</summary>
    Public Event TEF_Informar_Status(Mensagem As String)

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Tipo_RecPag, Tela_Origem)
    End Sub

End Class

Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' STAND-IN for the card-payment manager (TEF) with its card terminal and acquirer, which are outside this program.
''' It stands for a computer whose TEF manager does not answer: whether the installation uses TEF is read from its
''' fiscal parameters (Parametros_Fiscal.Utilizo_TEF), but every payment sent to the manager is refused, so no card
''' payment is ever approved through it.
''' </summary>
Public Class Gerenciador_TEF

    Private Const SEM_GERENCIADOR As String = "O gerenciador de TEF não respondeu neste computador. Receba o cartão por outra forma."

    ''' <summary>Whether this installation's fiscal parameters (Ambiente.Fiscal.Geral.Ordem_Parametros_Fiscal) say it uses TEF.</summary>
    Public Shared Function Utiliza_TEF() As Boolean
        Dim Ordem As Integer = Ambiente.Fiscal.Geral.Instancia.Ordem_Parametros_Fiscal
        If Ordem = 0 Then Return False
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Parametros = Contexto.Set(Of Parametros_Fiscal)().FirstOrDefault(Function(P) P.Ordem = Ordem)
            Return Parametros IsNot Nothing AndAlso Parametros.Utilizo_TEF
        End Using
    End Function

    ''' <summary>Sends a card payment of the value to the manager (Identificacao: the sale); returns the receipt text.</summary>
    Public Function Pagar(Valor As Decimal, Identificacao As String) As String
        Throw New InvalidOperationException(SEM_GERENCIADOR)
    End Function

End Class

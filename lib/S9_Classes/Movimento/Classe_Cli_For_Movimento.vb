''' <summary>
''' The customer or supplier of a movement: a Classe_Cli_For that finds the person by code or key
''' among the active rows, as a movement may only be made for an active one.
''' </summary>
Public Class Classe_Cli_For_Movimento
    Inherits Classe_Cli_For

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Reads the active customer or supplier of the code into Linha. The other arguments (the
    ''' screen's search of overdue accounts) are kept for the callers.
    ''' </summary>
    Public Function Acha1_Movimento_Codigo(Codigo As Object, Optional Tela As Object = Nothing, Optional Pesquisar_Contas_Atrasadas As Boolean = False, Optional Prazo_Dias_Atraso As Integer = 0, Optional Somente_Ativos As Boolean = True) As Boolean
        If Codigo Is Nothing OrElse Not IsNumeric(Codigo) Then Return False
        Return Acha1(CLng(Codigo), Somente_Ativos, False)
    End Function

    ''' <summary>Reads the customer or supplier of the key into Linha.</summary>
    Public Function Acha1_Movimento_Ordem(Ordem As Integer) As Boolean
        Return Acha1(Ordem, False, True)
    End Function

End Class

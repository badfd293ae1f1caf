''' <summary>
''' Checks of the text that screens add to dynamic queries.
''' </summary>
Public Module Contexto

    ''' <summary>
    ''' True when the criterion can go into a query: quotes and parentheses balanced (an open
    ''' clause may still be closed by the caller) and no statement separator or comment.
    ''' Tela_Em_Si is the screen the criterion comes from.
    ''' </summary>
    Public Function Criterio_Valida_Entrada_Geral(Tela_Em_Si As Object, Criterio As String) As Boolean
        If String.IsNullOrWhiteSpace(Criterio) Then Return False
        If Criterio.Contains(";") OrElse Criterio.Contains("--") OrElse Criterio.Contains("/*") Then Return False

        Dim Aspas As Integer = Criterio.Count(Function(C) C = """"c)
        If Aspas Mod 2 <> 0 Then Return False

        Dim Abertos As Integer = 0
        For Each C In Criterio
            If C = "("c Then Abertos += 1
            If C = ")"c Then Abertos -= 1
            If Abertos < 0 Then Return False
        Next
        Return True
    End Function

End Module

Imports S9_Excecao

''' <summary>Shows an error the program caught.</summary>
Public Module Modulo_Exibir_Erro

    ''' <summary>Shows the error's message.</summary>
    Public Sub ShowErrorDialog(Erro As Exception)
        Exibir_Excecao(New Excecao With {.Excecao = Erro})
    End Sub

End Module

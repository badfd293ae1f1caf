''' <summary>Dialogo_Modal for long messages: the text scrolls inside the window.</summary>
Public Class Dialogo_Modal_Com_Scroll
    Inherits Dialogo_Modal

    Public Sub New()
        Com_Rolagem = True
    End Sub

    ''' <summary>Shows the message and waits for the answer; returns the text of the button chosen.</summary>
    Public Shared Shadows Function Mostrar(Titulo As String, Mensagem As String, Optional Retorno_Foco As Object = Nothing,
                                           Optional Botoes As Object = Nothing, Optional Estilos_Botoes As Object = Nothing,
                                           Optional Padrao_Escape As Boolean = False, Optional Botao_Padrao As Object = "",
                                           Optional Tamanho As Tamanhos_Dialogo_Modal = S9_Funcoes.Tamanhos_Dialogo_Modal.Grande) As String
        Return Mostrar_Janela(New Dialogo_Modal_Com_Scroll, Titulo, Mensagem, Retorno_Foco, Botoes, Estilos_Botoes, Botao_Padrao, Tamanho,
                              Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Function
End Class

Imports System.Windows

Namespace Mensagens

    ''' <summary>The help and error messages the panels show.</summary>
    Public Module Mensagens_Tela

        ''' <summary>Shows the help of a panel: its title and its paragraphs.</summary>
        Public Sub Exibir_Ajuda(Titulo As String, Tela_Raiz As UIElement, Tela_Em_Si As UIElement, ParamArray Textos As String())
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, Titulo, String.Join(vbCrLf, Textos))
        End Sub

        ''' <summary>Tells the user the error of a routine (Origem: "module;routine;").</summary>
        Public Sub exibir_modulo_excecao(Mensagem As String, Origem As String, Codigo As Integer)
            Dialogo_Modal.Mostrar("Atenção", Mensagem, Nothing, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Busca_Media)
        End Sub

    End Module

End Namespace

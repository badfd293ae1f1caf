Imports System.Windows

''' <summary>Messages shown outside a screen's own dialog panel.</summary>
Public Module Mensagens

    ''' <summary>Shows the error of an action that could not return its result, in a message window over the active window.</summary>
    Public Sub Erro_Ao_Retornar(Excecao As Exception)
        If Excecao Is Nothing Then Exit Sub
        Dialogo_Modal.Mostrar("Atenção", Funcoes.Monta_String_Excecoes(Excecao))
    End Sub

End Module

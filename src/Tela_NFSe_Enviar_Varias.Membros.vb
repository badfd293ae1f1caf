Partial Public Class Tela_NFSe_Enviar_Varias

    ''' <summary>Once the sending panel is shown: sends the selected notes (the panel grows to show the errors, or, with none, offers to print them).</summary>
    Private Sub Tela_Enviada()
        Controlador.Enviar_NFSe_Selecionadas()
        If Controlador.Lista_Erros.Count > 0 Then _UC_Enviar_NFSe.Height = 350
        If Controlador.Lista_Erros.Count = 0 Then Exibir_Dialogo_Imprimir_Notas_Autorizadas()
    End Sub

End Class

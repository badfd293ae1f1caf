' Shows a help popup anchored to the help button of the general settings control, keeping at most
' one open at a time.
Imports S9_Classes.Classe_Saida_Tela_Ordem_Servico

Public Class UC_Movimento_Ordem_Servico_Manutencao_Configuracoes_Geral

    Public Property Tela_Pai As Tela_Movimento_Ordem_Servico_Manutencao_Configuracoes

    Private Sub B_Ajuda_Caract_Campos_Detalhes_Manut_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Caract_Campos_Detalhes_Manut.MouseUp

        ' The popup is kept per control instance. A new one is created only when none exists or
        ' the current one is closing, so clicks while it is open do nothing.
        Static Ajuda_Caract_Campos_Detalhes_Manut As Ajuda_Caract_Campos_Detalhes_Manut

        If Ajuda_Caract_Campos_Detalhes_Manut Is Nothing OrElse
           Ajuda_Caract_Campos_Detalhes_Manut.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechando Then

            Ajuda_Caract_Campos_Detalhes_Manut = New Ajuda_Caract_Campos_Detalhes_Manut
            Ajuda_Caract_Campos_Detalhes_Manut.Mostrar(Me, B_Ajuda_Caract_Campos_Detalhes_Manut)

        End If

    End Sub

End Class

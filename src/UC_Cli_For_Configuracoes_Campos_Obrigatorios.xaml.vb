Public Class Cli_For_Configuracoes_Campos_Obrigatorios

    ' ********************************************************************************************************************************************
    ' ****************************************** TELA AVULSA, FEITA PARA USAR SOMENTE NAS CONFIGURAÇÕES **********************************************
    ' ********************************************************************************************************************************************

    Private Sub B_Ajuda_Campos_Obrigatorios_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Campos_Obrigatorios.MouseUp

        ' Static keeps the last popup between clicks, one per instance of this control.
        Static cAjuda_Campos_Obrigatorios As Ajuda_Campos_Obrigatorios_CliFor

        ' A new popup is built only when none exists yet or the last one no longer reports Mostrando;
        ' otherwise the click only moves focus.
        If cAjuda_Campos_Obrigatorios Is Nothing OrElse cAjuda_Campos_Obrigatorios.Situacao <> JaltaRioControls.JaltaRioPopup_Situacao.Mostrando Then

            cAjuda_Campos_Obrigatorios = New Ajuda_Campos_Obrigatorios_CliFor
            cAjuda_Campos_Obrigatorios.Mostrar(Me, B_Ajuda_Campos_Obrigatorios, Nothing)

        End If

        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub

End Class

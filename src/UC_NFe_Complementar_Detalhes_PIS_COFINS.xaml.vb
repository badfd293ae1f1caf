' Shows or hides the PIS and COFINS input grids according to the CST chosen in ComboBox_CST_PIS.
' The selection handler takes the Configuracao of the chosen Fonte_Dados_PIS_COFINS, or of one
' built from CST_Nulo when nothing is selected, and passes it to Prepara_Interface. That method
' runs four helpers in a fixed order. Each helper toggles one sub-grid from a single
' Exibir_PIS_COFINS flag. Prepara_Interface then shows the shared outer grid
' Grid_Valores_PIS_COFINS again if either setting allows it.
Imports System.Windows
Imports JaltaRio_Funcoes

Public Class UC_NFe_Complementar_Detalhes_PIS_COFINS
    ''' <summary>
    ''' PIS and COFINS receive the same Normal and Substituicao settings. The call order matters:
    ''' each of the first three calls resets Grid_Valores_PIS_COFINS. Afterwards the outer value
    ''' grid is shown when either the Normal or the Substituicao setting is enabled.
    ''' </summary>
    Private Sub Prepara_Interface(Opcoes As S9_Classes.Configuracoes_Tela_PIS_COFINS)
        Prepara_PIS_Normal(Opcoes.Configuracao_Normal)
        Prepara_PIS_Substituicao(Opcoes.Configuracao_Substituicao)
        Prepara_COFINS_Normal(Opcoes.Configuracao_Normal)
        Prepara_COFINS_Substituicao(Opcoes.Configuracao_Substituicao)
        ' This final check is needed because Prepara_COFINS_Normal may have collapsed the outer
        ' grid last; e.g. with Normal off and Substituicao on, PIS Substituicao shows it, COFINS
        ' Normal collapses it, and this line shows it again.
        If Opcoes.Configuracao_Normal.Exibir_PIS_COFINS OrElse Opcoes.Configuracao_Substituicao.Exibir_PIS_COFINS Then Visibilidade.SetVisibilidade_Atual(Grid_Valores_PIS_COFINS, Windows.Visibility.Visible)
    End Sub

    Private Sub Prepara_PIS_Normal(Configuracao_Normal As S9_Classes.Configuracao_PIS_COFINS)
        If Configuracao_Normal.Exibir_PIS_COFINS Then
            Visibilidade.SetVisibilidade_Atual(Grid_Valores_PIS_COFINS, Windows.Visibility.Visible)
            Visibilidade.SetVisibilidade_Atual(Grid_PIS_Normal, Windows.Visibility.Visible)
        Else
            Visibilidade.SetVisibilidade_Atual(Grid_Valores_PIS_COFINS, Windows.Visibility.Collapsed)
            Visibilidade.SetVisibilidade_Atual(Grid_PIS_Normal, Windows.Visibility.Collapsed)

        End If
    End Sub
    Private Sub Prepara_PIS_Substituicao(Configuracao_Substituicao As S9_Classes.Configuracao_PIS_COFINS)
        If Configuracao_Substituicao.Exibir_PIS_COFINS Then
            Visibilidade.SetVisibilidade_Atual(Grid_Valores_PIS_COFINS, Windows.Visibility.Visible)
            Visibilidade.SetVisibilidade_Atual(Grid_PIS_Substituicao, Windows.Visibility.Visible)
        Else
            Visibilidade.SetVisibilidade_Atual(Grid_Valores_PIS_COFINS, Windows.Visibility.Collapsed)
            Visibilidade.SetVisibilidade_Atual(Grid_PIS_Substituicao, Windows.Visibility.Collapsed)
        End If
    End Sub
    Private Sub Prepara_COFINS_Normal(Configuracao_Normal As S9_Classes.Configuracao_PIS_COFINS)
        If Configuracao_Normal.Exibir_PIS_COFINS Then
            Visibilidade.SetVisibilidade_Atual(Grid_Valores_PIS_COFINS, Windows.Visibility.Visible)
            Visibilidade.SetVisibilidade_Atual(Grid_COFINS_Normal, Windows.Visibility.Visible)
        Else
            Visibilidade.SetVisibilidade_Atual(Grid_Valores_PIS_COFINS, Windows.Visibility.Collapsed)
            Visibilidade.SetVisibilidade_Atual(Grid_COFINS_Normal, Windows.Visibility.Collapsed)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other three helpers, this one leaves Grid_Valores_PIS_COFINS alone, so the outer
    ''' grid's state comes from Prepara_COFINS_Normal and the final check in Prepara_Interface.
    ''' </summary>
    Private Sub Prepara_COFINS_Substituicao(Configuracao_Substituicao As S9_Classes.Configuracao_PIS_COFINS)
        If Configuracao_Substituicao.Exibir_PIS_COFINS Then
            Visibilidade.SetVisibilidade_Atual(Grid_COFINS_Substituicao, Windows.Visibility.Visible)
        Else
            Visibilidade.SetVisibilidade_Atual(Grid_COFINS_Substituicao, Windows.Visibility.Collapsed)
        End If
    End Sub

    Private Sub ComboBox_CST_PIS_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles ComboBox_CST_PIS.SelectionChanged
        ' With no selection, all four sub-grids are collapsed by setting their Visibility property
        ' directly, before Prepara_Interface runs with the CST_Nulo settings.
        If ComboBox_CST_PIS.SelectedItem Is Nothing Then
            Grid_PIS_Normal.Visibility = Windows.Visibility.Collapsed
            Grid_PIS_Substituicao.Visibility = Windows.Visibility.Collapsed
            Grid_COFINS_Normal.Visibility = Windows.Visibility.Collapsed
            Grid_COFINS_Substituicao.Visibility = Windows.Visibility.Collapsed
        End If
        If ComboBox_CST_PIS.SelectedItem IsNot Nothing Then
            ' SelectedItem is converted to Fonte_Dados_PIS_COFINS, so the combo box items must be
            ' of that type or this assignment throws.
            Dim cst_selecionado As S9_Classes.Fonte_Dados_PIS_COFINS = ComboBox_CST_PIS.SelectedItem

            Prepara_Interface(cst_selecionado.Configuracao)
        Else
            ' A new Fonte_Dados_PIS_COFINS built from CST_Nulo supplies the settings for the
            ' no-selection case, so Prepara_Interface always receives a configuration.
            Prepara_Interface(New S9_Classes.Fonte_Dados_PIS_COFINS(New S9_Classes.PIS_COFINS_CST.CST_Nulo).Configuracao)
        End If
    End Sub
End Class

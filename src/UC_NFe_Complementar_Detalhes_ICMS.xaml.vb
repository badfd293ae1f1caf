' Shows or hides the ICMS value panels of this control to match the tax situation code picked in
' the CST combo box. The selection handler reads the configuration carried by the selected item
' and passes it to Prepara_Interface. Prepara_Interface picks between the retained-ICMS layout and
' the other layouts, then hands the normal and substitution settings to their own helpers. Each
' helper turns groups of grids on or off together, driven by boolean flags.
Imports System.Windows
Imports S9_Classes
Imports JaltaRio_Funcoes

Partial Public Class UC_NFe_Complementar_Detalhes_ICMS
    ''' <summary>
    ''' Builds the visible layout from the whole configuration. Grids this method and its helpers do
    ''' not touch keep whatever visibility they had before.
    ''' </summary>
    Private Sub Prepara_Interface(Opcoes As Configuracoes_Tela_ICMS)


        Select Case Opcoes.CST


            ' CST "60" shows only the retained panel. It hides the normal and substitution outer
            ' grids directly, so their inner grids keep their previous state.
            Case "60"
                'Retido
                Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Retido, True)

                Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Subst, False)
                Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Normal, False)

            Case Else
                'Outros
                Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Retido, False)


                ' Codigo "101" or "201" swaps in the Simples internal grid. Any other code,
                ' including an empty one, shows the normal internal grid.
                If {"101", "201"}.Contains(Opcoes.Codigo) Then
                    Modulo_Visibilidade.SetVisibilidade_Atual(Grid_ICMS_Normal_Interno, False)
                    Modulo_Visibilidade.SetVisibilidade_Atual(Grid_ICMS_Simples_Interno, True)
                Else
                    Modulo_Visibilidade.SetVisibilidade_Atual(Grid_ICMS_Normal_Interno, True)
                    Modulo_Visibilidade.SetVisibilidade_Atual(Grid_ICMS_Simples_Interno, False)
                End If


                ' The outer normal and substitution grids were not set above. On this path their
                ' visibility comes only from the Exibe_ICMS flags read by these two helpers.
                Prepara_ICMS_Normal(Opcoes.Configuracao_Normal)

                Prepara_ICMS_Substituicao(Opcoes.Configuracao_Substituicao)


        End Select


    End Sub

    ''' <summary>
    ''' Each of the three flags controls its own group independently. For example, Exibe_ICMS False
    ''' with Exibir_ICMS_Diferido True hides the normal values while still showing the deferral
    ''' grids.
    ''' </summary>
    Private Sub Prepara_ICMS_Normal(Configuracao_Normal As Configuracao_ICMS)

        If Configuracao_Normal.Exibe_ICMS Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Normal, True)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Percentual_Normal, True)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valor_ICMS_Normal, True)


        Else
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Normal, False)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Percentual_Normal, False)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valor_ICMS_Normal, False)

        End If


        If Configuracao_Normal.Exibir_Base_Calculo_Reduzida Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Calculo_Reduzida, True)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Calculo_Sem_Reducao, True)
        Else
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Calculo_Reduzida, False)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Calculo_Sem_Reducao, False)
        End If


        If Configuracao_Normal.Exibir_ICMS_Diferido Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valor_Perc_Dif_ICMS_Normal, True)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valor_Dif_ICMS_Normal, True)

        Else

            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valor_Perc_Dif_ICMS_Normal, False)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valor_Dif_ICMS_Normal, False)

        End If

    End Sub

    ''' <summary>
    ''' Shows the substitution outer grid, base and value together, or hides all three, depending on
    ''' Exibe_ICMS alone.
    ''' </summary>
    Private Sub Prepara_ICMS_Substituicao(Configuracao_Substituicao As Configuracao_ICMS)

        If Configuracao_Substituicao.Exibe_ICMS Then
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Subst, True)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valor_Base_ICMS_Subst, True)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valor_ICMS_Subst, True)


        Else
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Subst, False)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valor_Base_ICMS_Subst, False)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valor_ICMS_Subst, False)


        End If


    End Sub

    Private Sub ComboBox_CST_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles ComboBox_CST_ICMS.SelectionChanged

        ' A cleared selection hides all three outer value grids and leaves the inner grids as they
        ' were.
        If ComboBox_CST_ICMS.SelectedItem Is Nothing Then

            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Normal, False)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Subst, False)
            Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Retido, False)


        Else

            ' The warning is cleared once a valid CST is chosen, before the layout is rebuilt.
            ComboBox_CST_ICMS.Mensagem_Atencao = ""

            ' The combo items must be Fonte_Dados_ICMS. DirectCast throws InvalidCastException for
            ' any other item type.
            Prepara_Interface(DirectCast(ComboBox_CST_ICMS.SelectedItem, Fonte_Dados_ICMS).Configuracao)

        End If


    End Sub


End Class

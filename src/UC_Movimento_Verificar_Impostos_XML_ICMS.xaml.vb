' Drives the ICMS section of a tax-checking view for one movement item. Choosing a CST in the
' combo box yields a configuration object, which Prepara_Interface turns into show/hide calls on
' the retained, substitution, normal, deferred and reduced-base grids. Prepara_Interface branches
' on CST and Codigo, then delegates to Prepara_ICMS_Normal and Prepara_ICMS_Substituicao, so later
' steps can override visibility set by earlier ones. Two handlers recompute deferral fields on the
' item bound as DataContext. The parent view is found lazily by walking up the visual tree.
Imports System.Windows
Imports System.Windows.Controls

Public Class UC_Movimento_Verificar_Impostos_XML_ICMS

    ''' <summary>
    ''' Cache for Tela_Pai; stays Nothing until the first Get finds an ancestor or a caller assigns
    ''' it.
    ''' </summary>
    Private _Tela_Pai As S9_Telas.VerificarImpostosXml

    Public Property Tela_Pai As S9_Telas.VerificarImpostosXml
        Get
            ' The visual tree is searched only while nothing is cached, so if the search yields
            ' Nothing, the next Get searches again.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of S9_Telas.VerificarImpostosXml)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(ByVal value As S9_Telas.VerificarImpostosXml)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub ComboBox_CST_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox_CST_ICMS.SelectionChanged
        ' Clearing the selection collapses the normal, substitution and retained grids; every
        ' other grid keeps the state the last configuration left.
        If ComboBox_CST_ICMS.SelectedItem Is Nothing Then
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Normal, False, Visibility.Collapsed, Nothing)
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Subst, False, Visibility.Collapsed, Nothing)
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Retido, False, Visibility.Collapsed, Nothing)
        Else
            ' A selected item clears the warning text before the layout is rebuilt from that
            ' item's Configuracao.
            ComboBox_CST_ICMS.Mensagem_Atencao = ""
            Prepara_Interface(CType(ComboBox_CST_ICMS.SelectedItem, S9_Classes.Fonte_Dados_ICMS).Configuracao)
        End If
    End Sub

    Private Sub Prepara_Interface(ByVal Opcoes As S9_Classes.Configuracoes_Tela_ICMS)
        Select Case Opcoes.CST
            ' CST 60 shows only the retained-ICMS values and hides the normal, substitution and
            ' deferred grids, without consulting the nested configurations.
            Case "60"
                JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Retido, True, Visibility.Collapsed, Nothing)
                JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Subst, False, Visibility.Collapsed, Nothing)
                JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Normal, False, Visibility.Collapsed, Nothing)
                JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Diferido, False, Visibility.Collapsed, Nothing)

            Case Else
                JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Retido, False, Visibility.Collapsed, Nothing)

                ' Codigo 101 or 201 swaps the internal normal grid for the Simples grid; any other
                ' code, e.g. 102, shows the normal one.
                Select Case Opcoes.Codigo
                    Case "101", "201"
                        JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_ICMS_Normal_Interno, False, Visibility.Collapsed, Nothing)
                        JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_ICMS_Simples_Interno, True, Visibility.Collapsed, Nothing)

                    Case Else
                        JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_ICMS_Normal_Interno, True, Visibility.Collapsed, Nothing)
                        JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_ICMS_Simples_Interno, False, Visibility.Collapsed, Nothing)

                End Select

                ' Must run before the CST 10 check below, because Prepara_ICMS_Normal may show the
                ' deferred grid and that check hides it again.
                Prepara_ICMS_Normal(Opcoes.Configuracao_Normal)

                If Opcoes.CST = "10" Then
                    JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Diferido, False, Visibility.Collapsed, Nothing)
                End If

                Prepara_ICMS_Substituicao(Opcoes.Configuracao_Substituicao)

        End Select

    End Sub

    Private Sub Prepara_ICMS_Normal(ByVal Configuracao_Normal As S9_Classes.Configuracao_ICMS)

        ' The deferred grid is hidden first, so it ends up visible only when both Exibe_ICMS and
        ' Exibir_ICMS_Diferido are True.
        JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Diferido, False, Visibility.Collapsed, Nothing)

        If Configuracao_Normal.Exibe_ICMS = True Then
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Normal, True, Visibility.Collapsed, Nothing)
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Percentual_Normal, True, Visibility.Collapsed, Nothing)
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valor_ICMS_Normal, True, Visibility.Collapsed, Nothing)

            If Configuracao_Normal.Exibir_ICMS_Diferido = True Then
                JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Diferido, True, Visibility.Collapsed, Nothing)
            End If

        Else
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Normal, False, Visibility.Collapsed, Nothing)
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Percentual_Normal, False, Visibility.Collapsed, Nothing)
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valor_ICMS_Normal, False, Visibility.Collapsed, Nothing)
        End If

        ' The reduced and unreduced base grids are toggled together, independently of Exibe_ICMS.
        If Configuracao_Normal.Exibir_Base_Calculo_Reduzida Then
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Calculo_Reduzida, True, Visibility.Collapsed, Nothing)
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Calculo_Sem_Reducao, True, Visibility.Collapsed, Nothing)

        Else
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Calculo_Reduzida, False, Visibility.Collapsed, Nothing)
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Base_Calculo_Sem_Reducao, False, Visibility.Collapsed, Nothing)

        End If

    End Sub

    Private Sub Prepara_ICMS_Substituicao(ByVal Configuracao_Substituicao As S9_Classes.Configuracao_ICMS)

        ' The three substitution grids always share one state, taken from Exibe_ICMS.
        If Configuracao_Substituicao.Exibe_ICMS = True Then
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Subst, True, Visibility.Collapsed, Nothing)
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valor_Base_ICMS_Subst, True, Visibility.Collapsed, Nothing)
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valor_ICMS_Subst, True, Visibility.Collapsed, Nothing)
        Else
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valores_ICMS_Subst, False, Visibility.Collapsed, Nothing)
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valor_Base_ICMS_Subst, False, Visibility.Collapsed, Nothing)
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Valor_ICMS_Subst, False, Visibility.Collapsed, Nothing)
        End If

    End Sub
    Private Sub Valores_Lost_Focus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Valor_ICMS_Diferido_Op.LostFocus, Valor_Perc_ICMS_Diferido.LostFocus
        ' Runs when the operation value or deferral percentage loses focus. The normal value is
        ' the operation value less the deferred share, e.g. 1000 at 33.33 percent gives 1000 -
        ' 333.3 = 666.7.
        If Item_Atual Is Nothing Then Exit Sub

        Item_Atual.Linha_Banco_Dados.ICMS_Normal_Valor = Item_Atual.Linha_Banco_Dados.ICMS_Diferido_Valor_Operacao - (Item_Atual.Linha_Banco_Dados.ICMS_Diferido_Valor_Operacao * Item_Atual.Linha_Banco_Dados.ICMS_Diferido_Percentual) / 100
        ' Must follow the line above because it reads the normal value just written, so the
        ' deferred amount equals operation times percent / 100, which is 333.3 in the example.
        Item_Atual.Linha_Banco_Dados.ICMS_Diferido_Valor_Diferimento = Item_Atual.Linha_Banco_Dados.ICMS_Diferido_Valor_Operacao - Item_Atual.Linha_Banco_Dados.ICMS_Normal_Valor
    End Sub
    Private Sub Valores_Diferido_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Valor_Perc_ICMS_Diferido_Normal.TextChanged, Valor_ICMS_Diferimento.TextChanged, Valor_Base_ICMS_Diferido.TextChanged
        If Item_Atual Is Nothing Then Exit Sub

        ' Mirrors the normal base, value and percentage into the deferred fields whenever any of
        ' the three deferred text boxes changes.
        Item_Atual.Linha_Banco_Dados.ICMS_Diferido_Base = Item_Atual.Linha_Banco_Dados.ICMS_Normal_Base
        Item_Atual.Linha_Banco_Dados.ICMS_Diferido_Normal_Valor = Item_Atual.Linha_Banco_Dados.ICMS_Normal_Valor
        Item_Atual.Linha_Banco_Dados.ICMS_Diferido_Normal_Percentual = Item_Atual.Linha_Banco_Dados.ICMS_Normal_Percentual

    End Sub

    Private ReadOnly Property Item_Atual As S9_Classes.Movimento_Item
        Get
            ' CType returns Nothing for a Nothing DataContext, which the handlers check, but
            ' throws InvalidCastException if the DataContext is some other type.
            Return CType(Me.DataContext, S9_Classes.Movimento_Item)
        End Get
    End Property


    Private Async Sub Copiar_CST_Para_Todos_Click(sender As Object, e As RoutedEventArgs) Handles Copiar_CST_Para_Todos.Click
        ' Forwards the click to Copiar_CST_ICMS_Para_Todos with the original sender and Nothing as
        ' event arguments.
        Copiar_CST_ICMS_Para_Todos(sender, Nothing)
    End Sub

End Class

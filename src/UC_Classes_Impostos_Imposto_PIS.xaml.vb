' Drives the PIS tax panel of a tax-class screen. Picking a CST entry reads that entry's screen
' configuration, then shows or hides the normal and substitution grids, sets their toggles and
' locks a toggle when the configuration makes it mandatory. Each toggle then reveals or collapses
' its own content panel with animations. The parent screen must be assigned through Tela_Pai,
' which also captures the parent's controller.
Imports S9_Classes
Imports System.Windows.Controls
Imports S9_Funcoes.Modulo_Animacoes
Imports JaltaRio_Funcoes
Imports S9_Recursos.Animacoes


Partial Public Class UC_Classes_Impostos_Imposto_PIS


#Region "Variaveis"
    Private _Tela_Pai As TaxClassTaxesScreen
    ''' <summary>
    ''' Filled only from the parent screen when Tela_Pai is assigned.
    ''' </summary>
    Private _Controlador As Classe_Classe_Imposto
#End Region

#Region "Environment"
    Property Tela_Pai() As TaxClassTaxesScreen
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As TaxClassTaxesScreen)
            _Tela_Pai = value

            ' Reads the controller from the new parent, so the assigned parent must not be
            ' Nothing.
            _Controlador = _Tela_Pai.Controlador

        End Set
    End Property

#End Region

#Region "Interface"
    Private Sub Calcula_PIS_Normal_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Calcula_PIS_Normal.Checked

        PIS_Normal_Conteudo.Visibility = System.Windows.Visibility.Visible

        ' Visibility is set before the show animation so the animation can be seen.
        PIS_Normal_Conteudo.Exibir(callback:=Nothing)

    End Sub

    Private Sub Calcula_ICMS_Normal_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Calcula_PIS_Normal.Unchecked


        ' Collapsing is deferred to the callback so the hide animation plays before the panel
        ' leaves the layout.
        PIS_Normal_Conteudo.Ocultar(callback:=Sub() PIS_Normal_Conteudo.Visibility = System.Windows.Visibility.Collapsed)

    End Sub

    Private Sub Calcula_PIS_Substituicao_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Calcula_PIS_Substituicao.Checked

        PIS_Substituicao_Conteudo.Visibility = System.Windows.Visibility.Visible

        PIS_Substituicao_Conteudo.Exibir(callback:=Nothing)

    End Sub

    Private Sub Calcula_ICMS_Substituicao_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Calcula_PIS_Substituicao.Unchecked


        PIS_Substituicao_Conteudo.Ocultar(callback:=Sub() PIS_Substituicao_Conteudo.Visibility = System.Windows.Visibility.Collapsed)

    End Sub

    Private Sub ComboBox_CST_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBox_CST_PIS.SelectionChanged

        ' Index 0 or no selection (-1) animates the help text to height 15; any later entry
        ' shrinks it to 0.
        If ComboBox_CST_PIS.SelectedIndex > 0 Then
            Texto_Ajuda.Animar_Altura(Nothing, CType(0, System.Nullable(Of Integer)), Nothing, 100)
        Else
            Texto_Ajuda.Animar_Altura(Nothing, CType(15, System.Nullable(Of Integer)), Nothing, 100)
        End If

        ' With nothing selected, both grids collapse and their toggles keep their current state.
        If ComboBox_CST_PIS.SelectedItem Is Nothing Then
            Grid_PIS_Normal.Ocultar(callback:=Sub() Grid_PIS_Normal.Visibility = System.Windows.Visibility.Collapsed)
            Grid_PIS_Substituicao.Ocultar(callback:=Sub() Grid_PIS_Substituicao.Visibility = System.Windows.Visibility.Collapsed)
        Else
            ' Assumes every combo item is a Fonte_Dados_PIS_COFINS; its Configuracao drives both
            ' sections.
            Prepara_Interface(CType(ComboBox_CST_PIS.SelectedItem, S9_Classes.Fonte_Dados_PIS_COFINS).Configuracao)
        End If

    End Sub

    Private Sub Prepara_Interface(ByVal Opcoes As S9_Classes.Configuracoes_Tela_PIS_COFINS)

        Prepara_PIS_Normal(Opcoes.Configuracao_Normal)

        Prepara_PIS_Substituicao(Opcoes.Configuracao_Substituicao)

        ' The separator grows to 80 only when both sections are shown. For example, normal shown
        ' and substitution hidden animates it to 0.
        If Opcoes.Configuracao_Normal.Exibir_PIS_COFINS And Opcoes.Configuracao_Substituicao.Exibir_PIS_COFINS Then
            Separador_PIS.Animar_Largura(Nothing, CType(80, System.Nullable(Of Integer)), Nothing, 200)
        Else
            Separador_PIS.Animar_Largura(Nothing, CType(0, System.Nullable(Of Integer)), Nothing, 200)
        End If

    End Sub

    Private Sub Prepara_PIS_Normal(ByVal Configuracao_Normal As S9_Classes.Configuracao_PIS_COFINS)

        If Configuracao_Normal.Exibir_PIS_COFINS Then

            Grid_PIS_Normal.Visibility = System.Windows.Visibility.Visible
            Grid_PIS_Normal.Exibir(callback:=Nothing)
            ' The normal grid opens to width 210, while the substitution grid uses 340.
            Grid_PIS_Normal.Animar_Largura(Nothing, CType(210, System.Nullable(Of Integer)), Nothing, 200)

            ' When this changes the toggle's value, its Checked or Unchecked handler also shows or
            ' hides the inner content panel.
            Calcula_PIS_Normal.IsChecked = True

        Else

            Grid_PIS_Normal.Animar_Largura(Nothing, CType(0, System.Nullable(Of Integer)), Nothing, 200)
            ' Width shrink and hide animation run together, and collapse happens only once the
            ' hide completes.
            Grid_PIS_Normal.Ocultar(200, 0, callback:=Sub() Grid_PIS_Normal.Visibility = System.Windows.Visibility.Collapsed)

            Calcula_PIS_Normal.IsChecked = False

        End If

        ' A mandatory section disables its toggle, so the user cannot change the checked state set
        ' above.
        Calcula_PIS_Normal.IsEnabled = Not Configuracao_Normal.Obrigar_PIS_COFINS

    End Sub

    Private Sub Prepara_PIS_Substituicao(ByVal Configuracao_Substituicao As S9_Classes.Configuracao_PIS_COFINS)

        If Configuracao_Substituicao.Exibir_PIS_COFINS Then

            Grid_PIS_Substituicao.Visibility = System.Windows.Visibility.Visible
            Grid_PIS_Substituicao.Exibir(callback:=Nothing)
            Grid_PIS_Substituicao.Animar_Largura(Nothing, CType(340, System.Nullable(Of Integer)), Nothing, 200)

            Calcula_PIS_Substituicao.IsChecked = True

        Else

            Grid_PIS_Substituicao.Animar_Largura(Nothing, CType(0, System.Nullable(Of Integer)), Nothing, 200)
            Grid_PIS_Substituicao.Ocultar(200, 0, callback:=Sub() Grid_PIS_Substituicao.Visibility = System.Windows.Visibility.Collapsed)

            Calcula_PIS_Substituicao.IsChecked = False

        End If

        ' As in the normal section, Obrigar_PIS_COFINS True leaves the substitution toggle
        ' disabled.
        Calcula_PIS_Substituicao.IsEnabled = Not Configuracao_Substituicao.Obrigar_PIS_COFINS

    End Sub
#End Region
End Class

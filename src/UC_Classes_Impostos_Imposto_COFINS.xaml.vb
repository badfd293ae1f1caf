' Code-behind for a COFINS tax panel, made of a "normal" section and a "substitution" section,
' each with a checkbox that reveals its content. Choosing a CST in the combo box passes that
' item's configuration to Prepara_Interface. Prepara_Interface then calls one routine per section.
' Each routine shows or hides its section's grid and sets its checkbox. Setting a checkbox raises
' its Checked or Unchecked handler, which animates the inner content in or out, so selection
' changes flow down through the checkbox events rather than touching the content directly.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Funcoes

Public Class UC_Classes_Impostos_Imposto_COFINS

#Region "Objetos de Tela"

    Private _Tela_Pai As TaxClassTaxesScreen
    Private _Controlador As Classe_Classe_Imposto

    Public Property Tela_Pai As TaxClassTaxesScreen
        Get
            Return _Tela_Pai
        End Get
        Set(value As TaxClassTaxesScreen)
            ' Assigning the parent also caches its Controlador, so _Controlador is only updated
            ' when the parent is set through this property.
            _Tela_Pai = value
            _Controlador = _Tela_Pai.Controlador
        End Set
    End Property

#End Region

    Private Sub Calcula_COFINS_Normal_Checked(sender As Object, e As RoutedEventArgs) Handles Calcula_COFINS_Normal.Checked
        COFINS_Normal_Conteudo.Visibility = Windows.Visibility.Visible
        ' Visibility is made Visible before Exibir runs, otherwise the animation would play on a
        ' collapsed element and nothing would appear.
        COFINS_Normal_Conteudo.Exibir(100, 0, Nothing, True)
    End Sub

    Private Sub Calcula_COFINS_Normal_Unchecked(sender As Object, e As RoutedEventArgs) Handles Calcula_COFINS_Normal.Unchecked
        ' Collapsing happens inside the callback given to Ocultar, not right away.
        COFINS_Normal_Conteudo.Ocultar(100, 0,
                                       Sub() COFINS_Normal_Conteudo.Visibility = Windows.Visibility.Collapsed, True)

    End Sub

    Private Sub Calcula_COFINS_Substituicao_Checked(sender As Object, e As RoutedEventArgs) Handles Calcula_COFINS_Substituicao.Checked
        COFINS_Substituicao_Conteudo.Visibility = Windows.Visibility.Visible
        COFINS_Substituicao_Conteudo.Exibir(100, 0, Nothing, True)
    End Sub

    Private Sub Calcula_COFINS_Substituicao_Unchecked(sender As Object, e As RoutedEventArgs) Handles Calcula_COFINS_Substituicao.Unchecked
        COFINS_Substituicao_Conteudo.Ocultar(100, 0,
                                             Sub() COFINS_Substituicao_Conteudo.Visibility = Windows.Visibility.Collapsed, True)

    End Sub

    Private Sub ComboBox_CST_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox_CST_COFINS.SelectionChanged
        ' Index 0 counts as "no real choice": only then does the help text keep a height of 15;
        ' any later item shrinks it to 0.
        If ComboBox_CST_COFINS.SelectedIndex > 0 Then
            Texto_Ajuda.Animar_Altura(Nothing, 0, Nothing, 100, 0, Nothing, True)
        Else
            Texto_Ajuda.Animar_Altura(Nothing, 15, Nothing, 100, 0, Nothing, True)
        End If

        ' A cleared selection hides both section grids directly; otherwise the item must be a
        ' Fonte_Dados_PIS_COFINS, or the CType fails.
        If ComboBox_CST_COFINS.SelectedItem Is Nothing Then
            Grid_COFINS_Normal.Ocultar(100, 0,
                                       Sub() Grid_COFINS_Normal.Visibility = Windows.Visibility.Collapsed, True)

            Grid_COFINS_Substituicao.Ocultar(100, 0,
                                             Sub() Grid_COFINS_Substituicao.Visibility = Windows.Visibility.Collapsed, True)
        Else
            Prepara_Interface(CType(ComboBox_CST_COFINS.SelectedItem, Fonte_Dados_PIS_COFINS).Configuracao)
        End If
    End Sub

    Private Sub Prepara_Interface(Opcoes As Configuracoes_Tela_PIS_COFINS)

        'Preenche os impostos relacionados
        Prepara_COFINS_Normal(Opcoes.Configuracao_Normal)
        Prepara_COFINS_Substituicao(Opcoes.Configuracao_Substituicao)

        ' The separator only takes width (80) when both sections are shown; with one or none it
        ' shrinks to 0.
        If Opcoes.Configuracao_Normal.Exibir_PIS_COFINS And Opcoes.Configuracao_Substituicao.Exibir_PIS_COFINS Then
            Separador_COFINS.Animar_Largura(Nothing, 80, Nothing, 200, 0, Nothing, True)
        Else
            Separador_COFINS.Animar_Largura(Nothing, 0, Nothing, 200, 0, Nothing, True)
        End If
    End Sub

    Private Sub Prepara_COFINS_Normal(Configuracao_Normal As Configuracao_PIS_COFINS)
        If Configuracao_Normal.Exibir_PIS_COFINS Then

            Grid_COFINS_Normal.Visibility = Windows.Visibility.Visible
            Grid_COFINS_Normal.Exibir(100, 0, Nothing, True)
            Grid_COFINS_Normal.Animar_Largura(Nothing, 230, Nothing, 200, 0, Nothing, True)
            ' Setting IsChecked here raises Calcula_COFINS_Normal_Checked, which reveals the
            ' content. WPF raises Checked only on a change, so if the box was already ticked, the
            ' handler does not run again.
            Calcula_COFINS_Normal.IsChecked = True

        Else
            Grid_COFINS_Normal.Animar_Largura(Nothing, 0, Nothing, 200, 0, Nothing, True)
            Grid_COFINS_Normal.Ocultar(200, 0,
                                       Sub() Grid_COFINS_Normal.Visibility = Windows.Visibility.Collapsed, True)

            Calcula_COFINS_Normal.IsChecked = False
        End If

        ' When the configuration makes the tax mandatory, the checkbox is disabled, locking in the
        ' state just set above.
        Calcula_COFINS_Normal.IsEnabled = Not Configuracao_Normal.Obrigar_PIS_COFINS

    End Sub

    Private Sub Prepara_COFINS_Substituicao(Configuracao_Substituicao As Configuracao_PIS_COFINS)
        If Configuracao_Substituicao.Exibir_PIS_COFINS Then

            Grid_COFINS_Substituicao.Visibility = Windows.Visibility.Visible
            Grid_COFINS_Substituicao.Exibir(100, 0, Nothing, True)
            ' The substitution grid opens wider than the normal one: 340 against 230.
            Grid_COFINS_Substituicao.Animar_Largura(Nothing, 340, Nothing, 200, 0, Nothing, True)
            Calcula_COFINS_Substituicao.IsChecked = True

        Else
            Grid_COFINS_Substituicao.Animar_Largura(Nothing, 0, Nothing, 200, 0, Nothing, True)
            Grid_COFINS_Substituicao.Ocultar(200, 0,
                                             Sub() Grid_COFINS_Substituicao.Visibility = Windows.Visibility.Collapsed, True)

            Calcula_COFINS_Substituicao.IsChecked = False
        End If

        ' This works the same as the normal section: a mandatory tax disables its checkbox.
        Calcula_COFINS_Substituicao.IsEnabled = Not Configuracao_Substituicao.Obrigar_PIS_COFINS
    End Sub

End Class

' Code-behind for a WPF panel that sets up PIS and COFINS tax options for services. Choosing an
' entry in the CST combo box passes that entry's configuration to Prepara_Interface, which shows
' or hides the normal and substitution sections and sets their check boxes. Each section's check
' box handlers show its content panel with an animation, or hide it and collapse it afterwards.
' Tela_Pai must be assigned before the panel is used, because that is where the controller is
' taken from.
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Funcoes

Public Class UC_Classes_Impostos_Imposto_PIS_COFINS_Servico
    Private _Tela_Pai As TaxClassTaxesScreen
    Private _Controlador As Classe_Classe_Imposto

    Public Property Tela_Pai As TaxClassTaxesScreen
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As TaxClassTaxesScreen)
            ' The controller is read once, when the parent screen is assigned, so a different
            ' controller is picked up only by assigning Tela_Pai again.
            _Tela_Pai = value
            _Controlador = _Tela_Pai.Controlador
        End Set
    End Property

    Private Sub Base_PIS_COFINS_Tabela_Preco_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Base_PIS_COFINS_Tabela_Preco.Unchecked
        ' Turning off the price-table base puts the price-table combo box back on its first item.
        JaltaRioComboBox_Tabela_Preco.SelectedIndex = 0
    End Sub

    Private Dica As Ajuda_Tabela_PIS_COFINS_Serv
    Private Sub B_Ajuda_Tabela_PIS_COFINS_Serv_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Tabela_PIS_COFINS_Serv.MouseUp
        ' A new help popup is made only if none exists yet or the last one is hidden, so clicking
        ' again while it is open does not open a second one.
        If Dica Is Nothing OrElse Dica.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Ocultar Then
            Dica = New Ajuda_Tabela_PIS_COFINS_Serv
            Dica.Mostrar(Me, B_Ajuda_Tabela_PIS_COFINS_Serv)
        End If
    End Sub

    Private Sub Calcula_COFINS_Normal_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Calcula_COFINS_Normal.Checked
        ' The panel is made visible before Exibir runs, so the show animation plays on an element
        ' that can be seen.
        COFINS_Normal_Conteudo.Visibility = Windows.Visibility.Visible
        COFINS_Normal_Conteudo.Exibir()
    End Sub

    Private Sub Calcula_COFINS_Normal_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Calcula_COFINS_Normal.Unchecked
        ' The collapse is passed to Ocultar as a callback instead of being done here, so the panel
        ' stays visible while it is being hidden.
        COFINS_Normal_Conteudo.Ocultar(, , Sub() COFINS_Normal_Conteudo.Visibility = Windows.Visibility.Collapsed)
    End Sub

    Private Sub Calcula_COFINS_Substituicao_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Calcula_COFINS_Substituicao.Checked
        COFINS_Substituicao_Conteudo.Visibility = Windows.Visibility.Visible
        COFINS_Substituicao_Conteudo.Exibir()
    End Sub

    Private Sub Calcula_COFINS_Substituicao_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Calcula_COFINS_Substituicao.Unchecked
        COFINS_Substituicao_Conteudo.Ocultar(, , Sub() COFINS_Substituicao_Conteudo.Visibility = Windows.Visibility.Collapsed)
    End Sub

    ''' <summary>
    ''' Uses the same rules as Prepara_PIS_Normal: Exibir_PIS_COFINS decides visibility and the
    ''' checked state, and Obrigar_PIS_COFINS locks the check box. For example, with Exibir true and
    ''' Obrigar true the section is shown, checked and disabled, so the user cannot turn it off.
    ''' </summary>
    Private Sub Prepara_COFINS_Normal(ByVal Configuracao_Normal As Configuracao_PIS_COFINS)
        Visibilidade.SetVisibilidade_Atual(Grid_PIS_COFINS, Windows.Visibility.Visible)
        If Configuracao_Normal.Exibir_PIS_COFINS Then
            Visibilidade.SetVisibilidade_Atual(Grid_COFINS_Normal, Windows.Visibility.Visible)
            ' Setting IsChecked raises the Checked or Unchecked handler above, which shows or
            ' hides the content panel.
            Calcula_COFINS_Normal.IsChecked = True
        Else
            Visibilidade.SetVisibilidade_Atual(Grid_COFINS_Normal, Windows.Visibility.Collapsed)
            Calcula_COFINS_Normal.IsChecked = False
        End If

        Calcula_COFINS_Normal.IsEnabled = Not Configuracao_Normal.Obrigar_PIS_COFINS
    End Sub

    Private Sub Calcula_PIS_Normal_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Calcula_PIS_Normal.Checked
        PIS_Normal_Conteudo.Visibility = Windows.Visibility.Visible
        PIS_Normal_Conteudo.Exibir()
    End Sub

    ''' <summary>
    ''' Despite its name, this handler is wired to Calcula_PIS_Normal.Unchecked.
    ''' </summary>
    Private Sub Calcula_ICMS_Normal_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Calcula_PIS_Normal.Unchecked
        PIS_Normal_Conteudo.Ocultar(, , Sub() PIS_Normal_Conteudo.Visibility = Windows.Visibility.Collapsed)
    End Sub

    Private Sub Calcula_PIS_Substituicao_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Calcula_PIS_Substituicao.Checked
        PIS_Substituicao_Conteudo.Visibility = Windows.Visibility.Visible
        PIS_Substituicao_Conteudo.Exibir()
    End Sub

    Private Sub Calcula_ICMS_Substituicao_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Calcula_PIS_Substituicao.Unchecked
        PIS_Substituicao_Conteudo.Ocultar(, , Sub() PIS_Substituicao_Conteudo.Visibility = Windows.Visibility.Collapsed)
    End Sub

    Private Sub ComboBox_CST_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBox_CST_PIS.SelectionChanged
        ' The help text is shrunk to height 0 once an item after the first is chosen (index 2
        ' gives 0). It is grown to 15 when the first item is chosen or nothing is selected (index
        ' -1).
        If ComboBox_CST_PIS.SelectedIndex > 0 Then
            Texto_Ajuda.Animar_Altura(, 0)
        Else
            Texto_Ajuda.Animar_Altura(, 15)
        End If
        ' With no selection, both section groups are hidden, and the COFINS grids are collapsed in
        ' the same callbacks as their PIS grids.
        If ComboBox_CST_PIS.SelectedItem Is Nothing Then
            Grid_PIS_Normal.Ocultar(,, Sub()
                                           Grid_PIS_Normal.Visibility = Windows.Visibility.Collapsed
                                           Grid_COFINS_Normal.Visibility = Windows.Visibility.Collapsed
                                       End Sub)
            Grid_PIS_Substituicao.Ocultar(,, Sub()
                                                 Grid_PIS_Substituicao.Visibility = Windows.Visibility.Collapsed
                                                 Grid_COFINS_Substituicao.Visibility = Windows.Visibility.Collapsed
                                             End Sub)
        Else
            ' Every item in the combo box is expected to be a Fonte_Dados_PIS_COFINS; any other
            ' type makes this cast throw.
            Prepara_Interface(CType(ComboBox_CST_PIS.SelectedItem, Fonte_Dados_PIS_COFINS).Configuracao)
        End If
    End Sub

    Private Sub Prepara_Interface(ByVal Opcoes As Configuracoes_Tela_PIS_COFINS)
        ' The normal sections are set up first because they make Grid_PIS_COFINS visible, and an
        ' empty Codigo below must be able to collapse it again.
        Prepara_PIS_Normal(Opcoes.Configuracao_Normal)
        Prepara_COFINS_Normal(Opcoes.Configuracao_Normal)

        If Opcoes.Codigo = "" Then
            Visibilidade.SetVisibilidade_Atual(Grid_PIS_COFINS, Windows.Visibility.Collapsed)
        Else
            Visibilidade.SetVisibilidade_Atual(Grid_PIS_Substituicao, Windows.Visibility.Visible)
            ' Both the stored visibility kept by Visibilidade and the grid's own Visibility are
            ' set.
            Grid_PIS_Substituicao.Visibility = Windows.Visibility.Visible
            ' Checking and then unchecking makes the Unchecked handler run even if the box was
            ' already off, so the substitution panel always starts hidden.
            Calcula_PIS_Substituicao.IsChecked = True
            Calcula_PIS_Substituicao.IsChecked = False

            Visibilidade.SetVisibilidade_Atual(Grid_COFINS_Substituicao, Windows.Visibility.Visible)
            Grid_COFINS_Substituicao.Visibility = Windows.Visibility.Visible
            Calcula_COFINS_Substituicao.IsChecked = True
            Calcula_COFINS_Substituicao.IsChecked = False
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of Prepara_COFINS_Normal for PIS, driven by the same Configuracao_Normal flags.
    ''' </summary>
    Private Sub Prepara_PIS_Normal(ByVal Configuracao_Normal As Configuracao_PIS_COFINS)
        Visibilidade.SetVisibilidade_Atual(Grid_PIS_COFINS, Windows.Visibility.Visible)
        If Configuracao_Normal.Exibir_PIS_COFINS Then
            Visibilidade.SetVisibilidade_Atual(Grid_PIS_Normal, Windows.Visibility.Visible)
            Calcula_PIS_Normal.IsChecked = True
        Else
            Visibilidade.SetVisibilidade_Atual(Grid_PIS_Normal, Windows.Visibility.Collapsed)
            Calcula_PIS_Normal.IsChecked = False
        End If

        Calcula_PIS_Normal.IsEnabled = Not Configuracao_Normal.Obrigar_PIS_COFINS
    End Sub
End Class

' A user control for editing the PIS and COFINS settings of a tax class. Picking a CST in
' ComboBox_CST_PIS passes that item's Configuracao to Prepara_Interface, which shows or collapses
' the normal and substitution grids and sets their checkboxes. Setting a checkbox fires its
' Checked or Unchecked handler, and those handlers show or hide the matching content panel. The
' parent screen must be assigned through Tela_Pai so that _Controlador is filled from it.
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Partial Public Class UC_Classes_Impostos_Imposto_PIS_COFINS

    Private _Tela_Pai As TaxClassTaxesScreen
    Public Property Tela_Pai() As TaxClassTaxesScreen
        Get
            Tela_Pai = _Tela_Pai
        End Get
        Set(ByVal value As TaxClassTaxesScreen)
            _Tela_Pai = value
            ' The controller is copied once, when the parent is assigned, so the parent's
            ' Controlador must already be set at that moment.
            _Controlador = _Tela_Pai.Controlador
        End Set
    End Property

    Private _Controlador As Classe_Classe_Imposto

#Region "Movimentação da Página"

    ''' <summary>
    ''' Turning off the price-table base puts the price-table combo back on its first entry.
    ''' </summary>
    Private Sub Base_PIS_COFINS_Tabela_Preco_Unchecked(sender As Object, e As RoutedEventArgs) Handles Base_PIS_COFINS_Tabela_Preco.Unchecked
        JaltaRioComboBox_Tabela_Preco.SelectedIndex = 0
    End Sub

    Dim dpi As Ajuda_Tabela_PIS_COFINS
    ''' <summary>
    ''' A new help popup is created only when none exists or the last one has reached the Nada
    ''' state, so repeated clicks while it is open do not stack popups.
    ''' </summary>
    Private Sub B_Ajuda_Tabela_PIS_COFINS_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Tabela_PIS_COFINS.MouseUp
        If dpi Is Nothing OrElse dpi.Situacao = JaltaRioPopup_Situacao.Nada Then
            dpi = New Ajuda_Tabela_PIS_COFINS
            dpi.Mostrar(Me, B_Ajuda_Tabela_PIS_COFINS)
        End If
    End Sub

    Private Sub Calcula_COFINS_Normal_Checked(sender As Object, e As RoutedEventArgs) Handles Calcula_COFINS_Normal.Checked
        ' The panel is made visible before Exibir runs, so its show animation can be seen.
        COFINS_Normal_Conteudo.Visibility = Windows.Visibility.Visible
        COFINS_Normal_Conteudo.Exibir()
    End Sub

    Private Sub Calcula_COFINS_Normal_Unchecked(sender As Object, e As RoutedEventArgs) Handles Calcula_COFINS_Normal.Unchecked
        ' The panel is collapsed in the callback rather than here, so the hide animation plays
        ' before the panel leaves the layout; the other Unchecked handlers follow the same
        ' pattern.
        COFINS_Normal_Conteudo.Ocultar(100, 0, AddressOf _COFINS_Normal_Conteudo_Oculto, True)
    End Sub

    Private Sub _COFINS_Normal_Conteudo_Oculto()
        COFINS_Normal_Conteudo.Visibility = Windows.Visibility.Collapsed
    End Sub

    Private Sub Calcula_COFINS_Substituicao_Checked(sender As Object, e As RoutedEventArgs) Handles Calcula_COFINS_Substituicao.Checked
        COFINS_Substituicao_Conteudo.Visibility = Windows.Visibility.Visible
        COFINS_Substituicao_Conteudo.Exibir()
    End Sub

    Private Sub Calcula_COFINS_Substituicao_Unchecked(sender As Object, e As RoutedEventArgs) Handles Calcula_COFINS_Substituicao.Unchecked
        COFINS_Substituicao_Conteudo.Ocultar(100, 0, AddressOf _COFINS_Substituicao_Conteudo_Oculto, True)
    End Sub

    Private Sub _COFINS_Substituicao_Conteudo_Oculto()
        COFINS_Substituicao_Conteudo.Visibility = Windows.Visibility.Collapsed
    End Sub

    Private Sub Prepara_COFINS_Normal(Configuracao_Normal As Configuracao_PIS_COFINS)
        Grid_PIS_COFINS.SetVisibilidade_Atual(Windows.Visibility.Visible)
        ' Setting IsChecked fires the Checked or Unchecked handler above, which also shows or
        ' hides COFINS_Normal_Conteudo.
        If Configuracao_Normal.Exibir_PIS_COFINS Then
            Grid_COFINS_Normal.SetVisibilidade_Atual(Windows.Visibility.Visible)
            Calcula_COFINS_Normal.IsChecked = True
        Else
            Grid_COFINS_Normal.SetVisibilidade_Atual(Windows.Visibility.Collapsed)
            Calcula_COFINS_Normal.IsChecked = False
        End If
        ' When the configuration makes the tax mandatory, the checkbox is locked in the state just
        ' set.
        Calcula_COFINS_Normal.IsEnabled = Not Configuracao_Normal.Obrigar_PIS_COFINS
    End Sub

    Private Sub Calcula_PIS_Normal_Checked(sender As Object, e As RoutedEventArgs) Handles Calcula_PIS_Normal.Checked
        PIS_Normal_Conteudo.Visibility = Windows.Visibility.Visible
        PIS_Normal_Conteudo.Exibir()
    End Sub

    ''' <summary>
    ''' Runs when Calcula_PIS_Normal is unchecked.
    ''' </summary>
    Private Sub Calcula_ICMS_Normal_Unchecked(sender As Object, e As RoutedEventArgs) Handles Calcula_PIS_Normal.Unchecked
        PIS_Normal_Conteudo.Ocultar(100, 0, AddressOf _PIS_Normal_Oculto, True)
    End Sub

    Private Sub _PIS_Normal_Oculto()
        PIS_Normal_Conteudo.Visibility = Windows.Visibility.Collapsed
    End Sub

    Private Sub Calcula_PIS_Substituicao_Checked(sender As Object, e As RoutedEventArgs) Handles Calcula_PIS_Substituicao.Checked
        PIS_Substituicao_Conteudo.Visibility = Windows.Visibility.Visible
        PIS_Substituicao_Conteudo.Exibir()
    End Sub

    ''' <summary>
    ''' Runs when Calcula_PIS_Substituicao is unchecked.
    ''' </summary>
    Private Sub Calcula_ICMS_Substituicao_Unchecked(sender As Object, e As RoutedEventArgs) Handles Calcula_PIS_Substituicao.Unchecked
        PIS_Substituicao_Conteudo.Ocultar(100, 0, AddressOf _PIS_Substituicao_Oculto, True)
    End Sub

    Private Sub _PIS_Substituicao_Oculto()
        PIS_Substituicao_Conteudo.Visibility = Windows.Visibility.Collapsed
    End Sub
#End Region

    Private Sub ComboBox_CST_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox_CST_PIS.SelectionChanged
        ' The help text is shrunk to height 0 once an entry after the first is chosen; index 0 or
        ' no selection (-1) brings it back to height 15.
        If ComboBox_CST_PIS.SelectedIndex > 0 Then
            Animar_Altura(Texto_Ajuda, Nothing, 0, Nothing, 100, 0, Nothing, True)
        Else
            Animar_Altura(Texto_Ajuda, Nothing, 15, Nothing, 100, 0, Nothing, True)
        End If
        ' With no selection, both grids are hidden, and each callback collapses the matching PIS
        ' and COFINS grids together.
        If ComboBox_CST_PIS.SelectedItem Is Nothing Then
            Grid_PIS_Normal.Ocultar(100, 0, AddressOf Esconder_PIS_Normal, True)
            Grid_PIS_Substituicao.Ocultar(100, 0, AddressOf Esconder_PIS_Substituicao, True)
        Else
            ' Every combo item must be a Fonte_Dados_PIS_COFINS, or DirectCast throws.
            Prepara_Interface(DirectCast(ComboBox_CST_PIS.SelectedItem, Fonte_Dados_PIS_COFINS).Configuracao)
        End If
    End Sub

    Private Sub Esconder_PIS_Normal()
        Grid_PIS_Normal.Visibility = Windows.Visibility.Collapsed
        Grid_COFINS_Normal.Visibility = Windows.Visibility.Collapsed
    End Sub

    Private Sub Esconder_PIS_Substituicao()
        Grid_PIS_Substituicao.Visibility = Windows.Visibility.Collapsed
        Grid_COFINS_Substituicao.Visibility = Windows.Visibility.Collapsed
    End Sub

    Private Sub Prepara_Interface(Opcoes As Configuracoes_Tela_PIS_COFINS)
        Prepara_PIS_Normal(Opcoes.Configuracao_Normal)
        Prepara_COFINS_Normal(Opcoes.Configuracao_Normal)
        ' This check must come after the two Prepara calls, because both of them make
        ' Grid_PIS_COFINS visible. With VB string comparison, a Codigo of Nothing also counts as
        ' empty here.
        If Opcoes.Codigo = "" Then
            Grid_PIS_COFINS.SetVisibilidade_Atual(Windows.Visibility.Collapsed)
        Else
            Grid_COFINS_Substituicao.SetVisibilidade_Atual(Windows.Visibility.Visible)
            ' Checking and then unchecking fires the Unchecked handler in either case, so the
            ' substitution box always ends unchecked and its content is hidden, whatever its
            ' earlier state. If the box was already checked, only Unchecked fires.
            Calcula_COFINS_Substituicao.IsChecked = True
            Calcula_COFINS_Substituicao.IsChecked = False
            Grid_PIS_Substituicao.SetVisibilidade_Atual(Windows.Visibility.Visible)
            Calcula_PIS_Substituicao.IsChecked = True
            Calcula_PIS_Substituicao.IsChecked = False
        End If
    End Sub

    Private Sub Prepara_PIS_Normal(Configuracao_Normal As Configuracao_PIS_COFINS)
        Grid_PIS_COFINS.SetVisibilidade_Atual(Windows.Visibility.Visible)
        ' Example: with Exibir_PIS_COFINS True and Obrigar_PIS_COFINS True, the PIS grid is shown
        ' and the box is checked and disabled.
        If Configuracao_Normal.Exibir_PIS_COFINS Then
            Grid_PIS_Normal.SetVisibilidade_Atual(Windows.Visibility.Visible)
            Calcula_PIS_Normal.IsChecked = True
        Else
            Grid_PIS_Normal.SetVisibilidade_Atual(Windows.Visibility.Collapsed)
            Calcula_PIS_Normal.IsChecked = False
        End If
        Calcula_PIS_Normal.IsEnabled = Not Configuracao_Normal.Obrigar_PIS_COFINS
    End Sub

End Class

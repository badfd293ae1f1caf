' WPF user control for the IPI settings of a tax class screen. Assigning Tela_Pai also caches that
' screen's controller. Picking a CST in the combo box passes that item's configuration to
' Prepara_Interface, which shows or hides the IPI grid and sets the calculate checkbox. That
' checkbox's Checked and Unchecked handlers then show or hide the IPI content panel.
Imports JaltaRioControls.Helpers
Imports S9_Classes
Imports S9_Funcoes
Imports System.Windows.Controls.Primitives
Imports S9_Telas.Metodos
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports JaltaRio_Funcoes.Extensoes_Opacidade
Imports JaltaRio_Funcoes.Extensoes_Exportar
Imports JaltaRio_Funcoes.Extensoes_Foco
Public Class UC_Classes_Impostos_Imposto_IPI

    Private _Tela_Pai As TaxClassTaxesScreen
    Public Property Tela_Pai As TaxClassTaxesScreen
        Set(value As TaxClassTaxesScreen)
            _Tela_Pai = value
            ' This setter is the only place _Controlador is assigned; DirectCast throws if the
            ' parent's controller is not a Classe_Classe_Imposto.
            _Controlador = DirectCast(_Tela_Pai.Controlador, S9_Classes.Classe_Classe_Imposto)
        End Set
        Get
            Return _Tela_Pai
        End Get
    End Property

    Private _Controlador As S9_Classes.Classe_Classe_Imposto
#Region "Exibe os itens de Acordo com a Configuração"


    Private Sub Calcula_IPI_Checked(sender As Object, e As RoutedEventArgs) Handles Calcula_IPI.Checked
        IPI_Conteudo.Exibir()
    End Sub

    Private Sub Calcula_IPI_Unchecked(sender As Object, e As RoutedEventArgs) Handles Calcula_IPI.Unchecked
        IPI_Conteudo.Ocultar(, , , True)
    End Sub

    Private Sub ComboBox_CST_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBox_CST_IPI.SelectionChanged
        ' The help text stays 15 high for index 0 and for no selection (-1), and collapses to 0
        ' once a real CST is chosen.
        If ComboBox_CST_IPI.SelectedIndex > 0 Then
            Texto_Ajuda.Animar_Altura(, 0)
        Else
            Texto_Ajuda.Animar_Altura(, 15)
        End If
        ' With no selection the grid is hidden and Prepara_Interface is skipped, so the checkbox
        ' keeps its last state.
        If ComboBox_CST_IPI.SelectedItem Is Nothing Then
            Grid_IPI.Ocultar()
            Exit Sub
        End If
        Prepara_Interface(DirectCast(ComboBox_CST_IPI.SelectedItem, Fonte_Dados_IPI).Configuracao)
    End Sub

    Private Sub Prepara_Interface(ByVal Opcoes As Configuracoes_Tela_IPI)

        If Opcoes.Configuracao.Exibir_IPI = True Then
            Grid_IPI.Visibility = Windows.Visibility.Visible
            Grid_IPI.Exibir()
            Grid_IPI.Animar_Largura(, 330)
            ' Setting IsChecked raises the Checked or Unchecked handler only when the value
            ' actually changes.
            Calcula_IPI.IsChecked = True
        Else
            Grid_IPI.Animar_Largura(, 0)
            ' Visibility is collapsed in the callback so the fade can finish before the grid
            ' leaves the layout.
            Grid_IPI.Ocultar(200, , Sub()
                                        Grid_IPI.Visibility = Windows.Visibility.Collapsed
                                    End Sub, True)
            Calcula_IPI.IsChecked = False
        End If
        ' A mandatory configuration locks the checkbox in the state chosen above.
        Calcula_IPI.IsEnabled = Not (Opcoes.Configuracao.Obrigar_IPI)

    End Sub


#End Region

    Dim Ajuda_CST_IP As Ajuda_CST_IPI

    Private Sub B_Ajuda_CST_IPI_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_CST_IPI.MouseUp
        ' A new popup is created only when none exists or the last one is closed, so repeated
        ' clicks open no duplicates.
        If Ajuda_CST_IP Is Nothing OrElse Ajuda_CST_IP.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Ajuda_CST_IP = New Ajuda_CST_IPI
            Ajuda_CST_IP.Mostrar(Me, Me.B_Ajuda_CST_IPI)
        End If
    End Sub

End Class

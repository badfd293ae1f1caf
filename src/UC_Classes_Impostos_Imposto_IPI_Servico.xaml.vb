' A WPF user control that shows or hides the IPI fields according to the CST option chosen in a
' combo box. Each selection runs Prepara_Interface, which widens or collapses Grid_IPI, checks or
' unchecks Calcula_IPI and decides whether it can be toggled. Toggling Calcula_IPI in turn shows
' or hides IPI_Conteudo.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Funcoes

Public Class UC_Classes_Impostos_Imposto_IPI_Servico
    Inherits System.Windows.Controls.UserControl

    Dim _Tela_Pai As TaxClassTaxesScreen
    Dim _Controlador As Classe_Classe_Imposto

#Region "Propriedades"

    Public Property Tela_Pai As TaxClassTaxesScreen
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As TaxClassTaxesScreen)
            _Tela_Pai = value
            ' _Controlador is only set here, so it stays Nothing until Tela_Pai is assigned.
            _Controlador = _Tela_Pai.Controlador
        End Set
    End Property

#End Region

#Region "Métodos de Controle"

#End Region

#Region "Métodos"

    Private Sub Calcula_IPI_Checked(sender As Object, e As RoutedEventArgs) Handles Calcula_IPI.Checked
        Me.IPI_Conteudo.Exibir()
    End Sub

    Private Sub Calcula_IPI_Unchecked(sender As Object, e As RoutedEventArgs) Handles Calcula_IPI.Unchecked
        Me.IPI_Conteudo.Ocultar()
    End Sub

    Private Sub ComboBox_CST_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox_CST_IPI.SelectionChanged
        ' Index 0 or no selection (-1) shows the help text at height 15; any later index collapses
        ' it to 0.
        If (Me.ComboBox_CST_IPI.SelectedIndex > 0) Then
            Me.Texto_Ajuda.Animar_Altura(Nothing, 0)
        Else
            Me.Texto_Ajuda.Animar_Altura(Nothing, 15)
        End If

        ' With no selection the grid fades out, and only once that finishes is Calcula_IPI
        ' unchecked and the grid collapsed.
        If Me.ComboBox_CST_IPI.SelectedItem Is Nothing Then
            Me.Grid_IPI.Ocultar(100, 0, Sub()
                                            Me.Calcula_IPI.IsChecked = False
                                            Me.Grid_IPI.Visibility = Windows.Visibility.Collapsed
                                        End Sub, True)

        Else
            ' Any selected item that is not a Fonte_Dados_IPI makes DirectCast throw.
            Prepara_Interface(DirectCast(Me.ComboBox_CST_IPI.SelectedItem, Fonte_Dados_IPI).Configuracao)

        End If
    End Sub

    Private Sub Prepara_Interface(Opcoes As Configuracoes_Tela_IPI)
        If Opcoes.Configuracao.Exibir_IPI Then
            Me.Grid_IPI.Visibility = Windows.Visibility.Visible
            Me.Grid_IPI.Exibir()
            Me.Grid_IPI.Animar_Largura(Nothing, 330, Nothing, 200)
            ' Checking raises Calcula_IPI_Checked, which shows IPI_Conteudo.
            Me.Calcula_IPI.IsChecked = True
        Else
            Me.Grid_IPI.Animar_Largura(Nothing, 0, Nothing, 200)
            Me.Grid_IPI.Ocultar(200, 0, Sub()
                                            Me.Grid_IPI.Visibility = Windows.Visibility.Collapsed
                                        End Sub, True)
            Me.Calcula_IPI.IsChecked = False
        End If

        ' When Obrigar_IPI is true, the user cannot change the check state just set above.
        Me.Calcula_IPI.IsEnabled = Not Opcoes.Configuracao.Obrigar_IPI
    End Sub

#End Region

End Class

' Code-behind for a WPF user control that shows or hides the IPI value grid according to the
' configuration carried by the CST item chosen in the combo box. The control can find its parent
' verification screen in the visual tree, and its copy-to-all button hands off to
' Copiar_CST_IPI_Para_Todos.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports S9_Classes

Public Class UC_Movimento_Verificar_Impostos_XML_IPI

#Region "Prorpiedades"

    Private _Tela_Pai As VerificarImpostosXml
    ''' <summary>
    ''' Finds the nearest VerificarImpostosXml ancestor on first read and caches it. While the
    ''' cached value is Nothing, every read searches the tree again.
    ''' </summary>
    Public Property Tela_Pai As VerificarImpostosXml
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of VerificarImpostosXml)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As VerificarImpostosXml)
            _Tela_Pai = value
        End Set
    End Property

#End Region

#Region "Procedimentos"

    Private Sub ComboBox_CST_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBox_CST_IPI.SelectionChanged
        ' A cleared selection leaves the grid's visibility unchanged.
        If ComboBox_CST_IPI.SelectedItem Is Nothing Then Exit Sub
        ' DirectCast throws if the selected item is not a Fonte_Dados_IPI.
        Prepara_Interface(DirectCast(ComboBox_CST_IPI.SelectedItem, Fonte_Dados_IPI).Configuracao)
    End Sub

    Private Sub Prepara_Interface(Opcoes As Configuracoes_Tela_IPI)
        If Opcoes.Configuracao.Exibir_IPI = True Then
            Grid_Valores_IPI.Visibility = Visibility.Visible
        Else
            ' Collapsed rather than Hidden also removes the grid's layout space.
            Grid_Valores_IPI.Visibility = Visibility.Collapsed
        End If
    End Sub

#End Region

#Region "Botões"

    Private Async Sub Copiar_CST_Para_Todos_Click(sender As Object, e As RoutedEventArgs) Handles Copiar_CST_Para_Todos.Click
        ' Forwards the original sender and passes Nothing for the event arguments.
        Copiar_CST_IPI_Para_Todos(sender, Nothing)
    End Sub

#End Region

End Class

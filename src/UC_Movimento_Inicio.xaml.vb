' Raises the control's events for its host through public Envia_ methods, and keeps the
' Busca_Sequencia box numeric. Typed characters are rejected before they reach the box, and a box
' left empty is reset to 0 when focus leaves it. Only the filter result and the reset value shape
' that box's text.
Imports S9_Utilitarios_Dados.Utilitarios
Imports S9_Funcoes.Funcoes
Imports JaltaRioControls.Enumeradores
Imports S9_Recursos.Recursos
Imports System.Printing
Imports S9_Classes.Classe_Impostos
Imports System.Windows
Imports System.Windows.Input

Partial Public Class MovimentoInicioControl
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Event Novo_Movimento(ByVal Ordem_Operacao As Integer, ByVal Ordem_Cli_For As Long, ByVal Ordem_Vendedor_1 As Integer, ByVal Codigo_Vendedor_1 As Integer, ByVal Nome_Vendedor_1 As String, ByVal Ordem_Tabela_Preco As Integer, ByVal Nome_Tabela_Preco As String, ByVal Ordem_Vendedor_2 As Integer, ByVal Codigo_Vendedor_2 As Integer, ByVal Nome_Vendedor_2 As String, ByVal Ordem_Comissionado As Integer, ByVal Codigo_Comissionado As Integer, ByVal Nome_Comissionado As String, ByVal Ordem_Caixa As Integer)
    Public Event Trocou_Cliente()
    Public Event Sair()
    ''' <summary>
    ''' The name passed must match the bound property's name exactly, or WPF bindings to that
    ''' property will not refresh.
    ''' </summary>
    Public Sub Envia_Propriedade_Alterada(ByVal Nome As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(Nome))
    End Sub
    ''' <summary>
    ''' Forwards all fourteen arguments unchanged and in the same order, so handlers of
    ''' Novo_Movimento receive exactly what the caller supplied.
    ''' </summary>
    Public Sub Envia_Novo_Movimento(ByVal Ordem_Operacao As Integer, ByVal Ordem_Cli_For As Long, ByVal Ordem_Vendedor_1 As Integer, ByVal Codigo_Vendedor_1 As Integer, ByVal Nome_Vendedor_1 As String, ByVal Ordem_Tabela_Preco As Integer, ByVal Nome_Tabela_Preco As String, ByVal Ordem_Vendedor_2 As Integer, ByVal Codigo_Vendedor_2 As Integer, ByVal Nome_Vendedor_2 As String, ByVal Ordem_Comissionado As Integer, ByVal Codigo_Comissionado As Integer, ByVal Nome_Comissionado As String, ByVal Ordem_Caixa As Integer)
        RaiseEvent Novo_Movimento(Ordem_Operacao, Ordem_Cli_For, Ordem_Vendedor_1, Codigo_Vendedor_1, Nome_Vendedor_1, Ordem_Tabela_Preco, Nome_Tabela_Preco, Ordem_Vendedor_2, Codigo_Vendedor_2, Nome_Vendedor_2, Ordem_Comissionado, Codigo_Comissionado, Nome_Comissionado, Ordem_Caixa)
    End Sub
    Public Sub Envia_Sair()
        RaiseEvent Sair()
    End Sub
    Public Sub Envia_Trocou_Cliente()
        RaiseEvent Trocou_Cliente()
    End Sub


    Private Sub Busca_Sequencia_LostFocus(sender As Object, e As RoutedEventArgs) Handles Busca_Sequencia.LostFocus
        ' Deleting with Backspace or Delete raises no text input, so the key filter below cannot
        ' stop the box being emptied. This reset covers that case.
        If String.IsNullOrEmpty(Busca_Sequencia.Text) = True Then
            ' The integer 0 is converted implicitly and shows as "0".
            Busca_Sequencia.Text = 0
        End If

    End Sub

    Private Sub Busca_Sequencia_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Busca_Sequencia.PreviewTextInput
        ' An empty result marks the character as handled, so it never reaches the text box.
        If Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True
        End If


    End Sub

End Class

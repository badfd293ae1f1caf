' Shows a list of placeholder product rows and two buttons that open child screens. The Loaded
' handler binds the screen to itself and fills Lista. The ObservableCollection lets the bound view
' pick up each added row. B_Receber opens a receipt/payment screen built for receiving from a
' sale. B_Desconto opens the discount screen. Both go through Exibir_Tela with Tela_Raiz and
' Tela_Em_Si as the host targets.
Imports System.Collections.ObjectModel
Imports System.Windows

''' <summary>
''' Lógica interna para Tela_Agrupamento_Sequencias.xaml
''' </summary>
Partial Public Class Tela_Agrupamento_Sequencias
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Public Property Lista As New ObservableCollection(Of ProductItem)

    Private Sub B_Receber_Click(sender As Object, e As RoutedEventArgs) Handles B_Receber.Click
        ' Builds the receipt/payment data object in receive mode, with the sale as its origin
        ' screen and zero for the three numeric arguments.
        Dim Tela As New ReceiptPaymentScreen(New S9_Classes.Classe_Formas_Recebimento_Pagamento_v2(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber, S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Venda, 0, 0, 0, Nothing), Nothing, Nothing)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        ' Margin is set only after Exibir_Tela has placed the screen, leaving 10 on the left and
        ' right and 40 on the top and bottom.
        Tela.Margin = New Thickness(10, 40, 10, 40)
    End Sub

    Private Sub Tela_Agrupamento_Sequencias_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Binding paths in the XAML resolve against this instance, so they find Lista.
        DataContext = Me

        ' Adds four sample rows, since 0 To 3 is inclusive. Loaded can fire again when the screen
        ' is re-attached, so the rows are only added while the list is still empty.
        If Lista.Count = 0 Then
            For Contador_Demo As Integer = 0 To 3 Step 1
                Lista.Add(New ProductItem)
            Next
        End If
    End Sub

    Private Sub B_Desconto_Click(sender As Object, e As RoutedEventArgs) Handles B_Desconto.Click
        Dim Tela As New Tela_Agrupamento_Sequencias_Desconto

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub
End Class

''' <summary>
''' Each new instance starts with the same initializer values, so every sample row added on Loaded
''' looks identical.
''' </summary>
Public Class ProductItem

    Property Tipo As String = "N"
    Property Nome_Produto As String = "Produto Teste JaltaRio"
    Property Unidade As String = "UN"
    Property Quantidade As String = "1"
    Property Preco_Unit As Integer = "1000"
    Property Preco_Total As String = "1000"

End Class

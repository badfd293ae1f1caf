' Provides small helpers for the market exit movement screen, mostly about keyboard focus. Several
' helpers put focus back on the product/service search box inside the header control. Others push
' focus one step forward in tab order from the header, the search box, the customer editor, the
' payment receipt control or the screen itself. Shared predicates and converters test or read list
' items, such as the first unconfirmed line or a movement item's price table order. Dialog
' completion is routed to B_Limpar_MouseUp.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Recursos
Imports S9_Funcoes
Imports JaltaRio_Classe_Dados
Imports S9_Sync_Classes


Partial Public Class Tela_Movimento_Layout_Saida_Mercado
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged
    Implements ITela_Edicao_Local
    Implements ITela_Movimento
    Implements ITela_Pai_Menu_Fiscal
    Implements ITEF_Envio_Nota

    Private Sub MoveFocusFromProdServHeader()
        ' A WPF TraversalRequest with Next moves focus to the next focusable element after the
        ' header in tab order, so the target depends on the header's place in the visual tree.
        _UC_Movimento_Prod_Serv_Cabecalho.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub MoveFocusFromProdServSearch()
        _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub FocusProdServSearch()
        _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()
    End Sub

    Private Sub MoveFocusFromCustomerEditor()
        _UC_Edita_Cli_For.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub FocusProdServSearchAfterCustomer()
        _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()
    End Sub

    Private Sub FocusProdServSearchAfterLine()
        _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()
    End Sub

    Private Sub FocusProdServSearchAfterPayment()
        _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()
    End Sub

    Private Shared Function IsFirstUnconfirmedLine(ByVal F As S9_Classes.Classe_Entrada_Tela_Troca_Simplificada) As Boolean
        ' Both conditions must hold: Ordem 0 with Confirmado False gives True, while Ordem 0
        ' confirmed, or Ordem 1 unconfirmed, gives False.
        Return F.Linha.Ordem = 0 AndAlso F.Confirmado = False
    End Function

    Private Sub FocusProdServSearchAfterDialog()
        _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()
    End Sub

    Private Shared Function IsInitialLayoutItem(ByVal Item As Object) As Boolean
        ' This is a type test only: Nothing yields False, and subclasses of the initial layout
        ' control also match.
        Return TypeOf Item Is UC_Movimento_Layout_Mercado_Inicial
    End Function

    Private Sub OnDialogConcluido(ByVal sender As Dialogo, ByVal e1 As Dialogo_Concluido_EventArgs)
        ' The dialog arguments are ignored, so every completion runs the same handler as the clear
        ' button, whatever the result.
        B_Limpar_MouseUp()
    End Sub

    Private Sub AddNewLine()
        _Controlador_Movimento.Nova_Linha()
    End Sub

    Private Shared Function IsUserControl(ByVal Filho As Object) As Boolean
        Return TypeOf Filho Is System.Windows.Controls.UserControl
    End Function

    Private Shared Function Identity(ByVal Filho As Object) As Object
        Return Filho
    End Function

    Private Sub ShowSequenceNotFoundDialog()
        ' Shows a small modal dialog with centered text saying the entered sequence does not
        ' exist, and passes TextBlockExibicao_Sequencia along to it.
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "A Sequência informada não existe.",
                                                                  Nothing, Nothing, False,
                                                                  "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, TextBlockExibicao_Sequencia, Nothing, "", TextAlignment.Center, False, True, False)
    End Sub

    Private Sub MoveFocusToNextElement()
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub FocusProdServSearchFinal()
        _UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ.Focus()
    End Sub

    Private Sub MoveFocusFromPaymentReceipt()
        _UC_Recebimento_Pagamento.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Shared Function ToMovimentoItem(ByVal Item As Object) As Movimento_Item
        ' CType throws InvalidCastException when the item is not a Movimento_Item, and Nothing
        ' passes through as Nothing.
        Return CType(Item, Movimento_Item)
    End Function

    Private Shared Function GetPriceTableOrder(ByVal Item As Movimento_Item) As Integer
        ' Throws NullReferenceException if either the item or its Linha_Banco_Dados is Nothing.
        Return Item.Linha_Banco_Dados.Ordem_Tabela_Preco
    End Function

End Class

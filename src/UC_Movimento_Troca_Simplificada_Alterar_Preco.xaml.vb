' Lets the user lower the unit price of one movement item on the simplified exchange screen. The
' item is the panel's data context. Confirming validates the value and writes it to the item. It
' then hides the panel, returns focus to the caller's control, and recalculates taxes and totals
' on the parent's movement controller. F2 and Escape act as the confirm and cancel buttons.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes

Public Class UC_Movimento_Troca_Simplificada_Alterar_Preco

    Public ReadOnly Property Item_Atual As Movimento_Item

    Private _Tela_Pai As Tela_Troca_Simplificada
    Private _Retorno_Foco As Control

    Public Sub New(ByVal Tela_Pai As Tela_Troca_Simplificada, ByVal Item As Movimento_Item, ByVal Retorno_Foco As Control)
        InitializeComponent()
        _Item_Atual = Item
        _Retorno_Foco = Retorno_Foco
        _Tela_Pai = Tela_Pai
        Me.DataContext = Item
    End Sub

    Private Sub B_Confirmar_Click() Handles B_Confirmar.Click
        ' Raising the price is refused: with a current price of 10.00 and a new one of 12.00, a
        ' dialog shows, the field is marked with the error, and the item stays unchanged.
        If Item_Atual.Preco_Unitario < Novo_Preco.Valor Then
            Dim Mensagem As String = "O novo preço não pode ser superior ao atual."
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Novo_Preco, Nothing, "", TextAlignment.Center, False, True, False)
            Novo_Preco.Mensagem_Erro = Mensagem
            Exit Sub
        End If

        ' A zero value passes the first check whenever the current price is not negative, so it
        ' needs its own rejection.
        If Novo_Preco.Valor = 0 Then
            Dim Mensagem As String = "O novo preço não pode ser zero."
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Novo_Preco, Nothing, "", TextAlignment.Center, False, True, False)
            Novo_Preco.Mensagem_Erro = Mensagem
            Exit Sub
        End If

        ' Written before hiding so the recalculation in the callback sees the new price.
        Item_Atual.Preco_Unitario = Novo_Preco.Valor

        Modulo_Animacoes.Ocultar_Tela(Me, , , , Sub()
                                                    _Retorno_Foco.Focus()

                                                    ' Finds the entry controller whose non-deleted items
                                                    ' contain this item, then rebuilds that entry's
                                                    ' taxes and totals.
                                                    Dim Item_Entrada = _Tela_Pai.Controlador_Movimento.Controladores_Entrada.Where(Function(Controladores) Controladores.Controlador_Itens.Lista_Sem_Excluidos.Contains(Item_Atual)).FirstOrDefault()
                                                    Item_Entrada.Controlador_Itens.Configurar_Impostos_Itens()
                                                    Item_Entrada.Calcula_Campos_Totalizadores(Nothing)

                                                    ' atualizando totais
                                                    _Tela_Pai.Controlador_Movimento.Calcular_Valor_Produtos_Trocados()
                                                    ' Change notifications let bound views refresh the
                                                    ' returned list and the exchanged total.
                                                    _Tela_Pai.Controlador_Movimento.Envia_Propriedade_Alterada("Lista_Prod_Serv_Devolvidos")
                                                    _Tela_Pai.Controlador_Movimento.Envia_Propriedade_Alterada("Valor_Total_Produtos_Trocados")
                                                    _Tela_Pai.Controlador_Movimento.Envia_Propriedade_Alterada("Valor_Total_Produtos_Trocados")
                                                End Sub)

    End Sub

    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click
        Modulo_Animacoes.Ocultar_Tela(Me, , , , Sub() _Retorno_Foco.Focus())
    End Sub

    Private Sub UC_Moviento_Troca_Simplificada_Alterar_Quantidade_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset only for other keys, so F2 and Escape stop here.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Confirmar.IsEnabled Then
                    B_Confirmar.Focus()
                    B_Confirmar_Click()
                End If
            Case Key.Escape
                If B_Cancelar.IsEnabled Then
                    B_Cancelar.Focus()
                    B_Cancelar_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub UC_Moviento_Troca_Simplificada_Alterar_Quantidade_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The Static flag survives later Loaded events of this instance, so initial focus moves
        ' only on the first load.
        Static Foco_Inicial_Feito As Boolean = False
        If Foco_Inicial_Feito Then Exit Sub
        Foco_Inicial_Feito = True
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

End Class

' User control for partially receiving a purchase order inside the Tela_Movimento_Entrada screen.
' It binds to a Classe_Movimento_Pedido_Compra_Recebimento_Parcial controller built from the
' parent screen's movement controller. The quantity buttons pass an
' Atribuir_Quantidade_Pedido_Compra value to the controller. Confirming calls
' Controlador.Confirmar and raises Confirmou_Recebimento_Parcial with its two results. Cancelling
' hides the control and refocuses the parent. F2 and Escape mirror the Confirm and Cancel buttons.
Imports S9_Classes.Classe_Pedido_Vendas
Imports S9_Classes.Classe_Movimento_Entrada_Tela_Entrada
Imports S9_Classes.Classe_Movimento_Saida_Tela_Entrada
Imports S9_Funcoes.Dialogo
Imports S9_Dirty_Checker.Dirty_Checker
Imports System.Transactions
Imports System.Windows
Imports System.Windows.Input

Public Class UC_Movimento_Pedido_Compra_Recebimento_Parcial

#Region "Propriedades"

    Private _Espera_Geral As S9_Funcoes.Espera_Circular

    Property Tela_Pai As Tela_Movimento_Entrada
    Property Controlador As S9_Classes.Classe_Movimento_Pedido_Compra_Recebimento_Parcial

#End Region


#Region "Construtor"

    ''' <summary>
    ''' Tela_Pai must not be Nothing, because its Controlador_Movimento seeds the controller. The
    ''' controller becomes the DataContext, so every XAML binding in this control resolves against
    ''' it.
    ''' </summary>
    Public Sub New(ByVal Tela_Pai As Tela_Movimento_Entrada)
        InitializeComponent()

        Me.Tela_Pai = Tela_Pai

        Controlador = New S9_Classes.Classe_Movimento_Pedido_Compra_Recebimento_Parcial(Tela_Pai.Controlador_Movimento)

        Me.DataContext = Controlador

    End Sub

#End Region

#Region "Funções"

    ''' <summary>
    ''' Only forwards the chosen mode to the controller. Any change to the listed quantities comes
    ''' from the controller's own bound data.
    ''' </summary>
    Private Async Sub Alterar_Quantidade_Prod_Serv(ByVal Tipo As S9_Classes.Classe_Movimento_Pedido_Compra_Recebimento_Parcial.Atribuir_Quantidade_Pedido_Compra)
        Controlador.Atribuir_Quantidade(Tipo)
    End Sub

    Private Async Sub Confirmar_Recebimento_Parcial()
        ' If Confirmar throws, the event is not raised and the exception message is shown in an
        ' "Atenção" dialog over Tela_Raiz_Pedido_Compra_Entrega /
        ' Tela_Em_Si_Pedido_Compra_Entrega, with B_Confirmar as the last argument. Otherwise Item1
        ' and Item2 of the returned tuple become the event's Novo_Pedido_Compra and
        ' Novo_Movimento_Entrada.
        Try
            Dim Retorno = Controlador.Confirmar()
            RaiseEvent Confirmou_Recebimento_Parcial(Retorno.Item1, Retorno.Item2)
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Pedido_Compra_Entrega, Tela_Em_Si_Pedido_Compra_Entrega, "Atenção", ex.Message, , , , , , , B_Confirmar)
        End Try
    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Swaps a template column's cell template so the field being sorted on is highlighted. For
    ''' example, sorting the "Produto" column by "Linha_Banco_Dados.Codigo" selects
    ''' Template_Produto_Destaque_Codigo. Any other sort path on that column selects the _Nome
    ''' template. Non-template columns are left unchanged.
    ''' </summary>
    Private Sub DataGrid_Resultados_Alterou_Ordenacao(ByVal coluna As Object, e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles Lista_Prod_Serv.Alterou_Ordenacao
        If TypeOf (e.Coluna) Is JaltaRioControls.JaltaRioDataGridColuna_Template Then
            Dim Coluna_Template As JaltaRioControls.JaltaRioDataGridColuna_Template
            Coluna_Template = DirectCast(e.Coluna, JaltaRioControls.JaltaRioDataGridColuna_Template)
            If Coluna_Template.Header = "Produto" Then
                If e.SortMemberPath = "Linha_Banco_Dados.Codigo" Then
                    Coluna_Template.CellTemplate = FindResource("Template_Produto_Destaque_Codigo")
                Else
                    Coluna_Template.CellTemplate = FindResource("Template_Produto_Destaque_Nome")
                End If
            End If

            If e.Coluna.Header = "Tamanho" Then
                If e.SortMemberPath = "Linha_Banco_Dados.Codigo_Tamanho" Then
                    Coluna_Template.CellTemplate = FindResource("Template_Tamanho_Destaque_Codigo")
                Else
                    Coluna_Template.CellTemplate = FindResource("Template_Tamanho_Destaque_Nome")
                End If
            End If

            If e.Coluna.Header = "Cor" Then
                If e.SortMemberPath = "Linha_Banco_Dados.Codigo_Cor" Then
                    Coluna_Template.CellTemplate = FindResource("Template_Cor_Destaque_Codigo")
                Else
                    Coluna_Template.CellTemplate = FindResource("Template_Cor_Destaque_Nome")
                End If
            End If
        End If
    End Sub

    Private Sub UC_Movimento_Pedido_Compra_Recebimento_Parcial_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset only in Case Else. F2 and Escape are therefore
        ' consumed even when their button is disabled.
        e.Handled = True

        Select Case e.Key

            Case Key.F2
                If B_Confirmar.IsEnabled Then
                    ' Focus moves to the button before its handler runs, so the previously focused
                    ' control loses focus just as it would on a mouse click.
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

    Private Sub UC_Movimento_Pedido_Compra_Recebimento_Parcial_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance. Focus is therefore moved to
        ' the next element only on this control's first Loaded, not when it loads again.
        Static _focusMoved As Boolean = False
        If _focusMoved Then Exit Sub
        _focusMoved = True
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub B_Confirmar_Click() Handles B_Confirmar.Click
        Confirmar_Recebimento_Parcial()
    End Sub

    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click
        ' Hides this control through Modulo_Animacoes. The callback returns focus to the object
        ' that Tela_Pai reports for its current tab.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.Retorna_Objeto_Foco_Aba_Atual.Focus(), False, Nothing)
    End Sub

    Private Sub B_Quantidade_Equivalente_Click(sender As Object, e As RoutedEventArgs) Handles B_Quantidade_Equivalente.Click
        Alterar_Quantidade_Prod_Serv(S9_Classes.Classe_Movimento_Pedido_Compra_Recebimento_Parcial.Atribuir_Quantidade_Pedido_Compra.Quantidade_Equivalente)
    End Sub

    Private Sub B_Quantidade_Zero_Click(sender As Object, e As RoutedEventArgs) Handles B_Quantidade_Zero.Click
        Alterar_Quantidade_Prod_Serv(S9_Classes.Classe_Movimento_Pedido_Compra_Recebimento_Parcial.Atribuir_Quantidade_Pedido_Compra.Quantidade_Zero)
    End Sub

    Private Sub Busca_Operacao_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Operacao.Clicou_Lupa
        ' Opens the "Operações de Entrada - Busca" selection through the controller's
        ' Detalhe_Operacao, with Busca_Operacao passed as the field in two argument positions.
        Controlador.Detalhe_Operacao.Selecionar(Tela_Raiz_Pedido_Compra_Entrega, Tela_Em_Si_Pedido_Compra_Entrega, "Operações de Entrada - Busca", Busca_Operacao, Nothing, "", Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Busca_Operacao, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

#End Region

#Region "Objetos Eventos"

    ''' <summary>
    ''' Raised only after Controlador.Confirmar returns without throwing.
    ''' </summary>
    Event Confirmou_Recebimento_Parcial(ByVal Novo_Pedido_Compra As S9_Classes.Classe_Movimento_Entrada_Tela_Entrada.Retorno_Copia_Entrada, ByVal Novo_Movimento_Entrada As S9_Classes.Classe_Movimento_Entrada_Tela_Entrada.Retorno_Copia_Entrada)

#End Region

End Class

' This WPF control hosts a delivery step over a controller built from the parent screen's movement
' controller, and that controller is the data context. Confirming runs the controller's
' asynchronous exit confirmation. Cancelling just closes the control. Splitting a selected line
' opens a child screen, and its confirmation runs a partial delivery. Each success path plays the
' hide animation and then raises Concluiu_Entrega with the integer the controller returned.
' Failures are shown as dialogs inside this control's own root and content elements.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Tamanhos_Dialogo_Modal

Public Class UC_Movimento_Pedido_Venda_Entrega
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Raised only from the hide-animation callbacks, so listeners receive it after the control (or
    ''' the split screen) has finished hiding.
    ''' </summary>
    Public Event Concluiu_Entrega(Ordem_Novo_Movimento As Integer)
    Public Event Cancelou_Entrega()

#Region "Atributos"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Propriedades"
    Public Property Tela_Pai As ITela_Movimento

    Public Property Controlador As Classe_Movimento_Pedido_Venda

#End Region

#Region "Construtores"
    Public Sub New(Tela_Pai As ITela_Movimento)

        ' This call is required by the designer.
        Call InitializeComponent()
        Me.Tela_Pai = Tela_Pai
        ' The controller shares the parent's movement controller. Bindings without an explicit
        ' source resolve against it, not against this control's PropertyChanged.
        Controlador = New Classe_Movimento_Pedido_Venda(Tela_Pai.Controlador_Movimento)

        Me.DataContext = Controlador

    End Sub

#End Region

#Region "Métodos"
    Public Sub Envia_Propriedade_Alterada(Nome_Propriedade As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(Nome_Propriedade))
    End Sub

    ''' <summary>
    ''' This is an Async Sub, so any exception from Confirmar_Saida must be caught here; nothing
    ''' awaits this method. On success, the returned number is captured by the lambda and raised
    ''' once the 300 ms hide finishes.
    ''' </summary>
    Private Async Sub Confirmar_Entrega()
        Try
            Dim Ordem_Novo_Movimento = Await Controlador.Confirmar_Saida()
            S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Concluiu_Entrega(Ordem_Novo_Movimento))
        Catch Ex As Exception
            Call Dialogo.Exibir(Me.Tela_Raiz_Pedido_Venda_Entrega, Me.Tela_Em_Si_Pedido_Venda_Entrega, "Atenção", Ex.Message,,, False,, ExtraPequeno,, Me.B_Confirmar,,, TextAlignment.Center,,, False)
        End Try
    End Sub

#End Region

#Region "Validações"

#End Region

#Region "Controlador"

#End Region

#Region "Campos"


    Private Sub UC_Movimento_Pedido_Venda_Entrega_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front, and Case Else undoes that. As a result, F2 and
        ' Escape are consumed even when their button is disabled, while all other keys keep
        ' routing.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                ' Checking IsEnabled makes the shortcut follow the same availability as the button
                ' it mirrors.
                If B_Confirmar.IsEnabled Then
                    Confirmar_Entrega()
                End If

            Case Key.Escape
                If B_Cancelar.IsEnabled Then
                    B_Cancelar_Click()
                End If

            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub UC_Movimento_Pedido_Venda_Entrega_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method persists per instance. If Loaded fires again after
        ' the control is re-added to the tree, focus is not moved a second time.
        Static _focusApplied As Boolean = False

        If _focusApplied Then Exit Sub
        _focusApplied = True

        ' When the corporate setting is off, focus starts on Cancel; otherwise it starts on the
        ' operation search box.
        If Not S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate Then
            Call B_Cancelar.Focus
        Else
            Call Busca_Operacao.Focus
        End If
        
    End Sub

#Region "Operações"

    Private Sub Busca_Operacao_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Operacao.Clicou_Lupa
        Dim Passar_Tempo As Thickness


        Call Controlador.Detalhe_Operacao.Selecionar(Me.Tela_Raiz_Pedido_Venda_Entrega, Me.Tela_Em_Si_Pedido_Venda_Entrega,
                                                     "Operações de Saída - Busca", Me.Busca_Operacao, , Me.Busca_Operacao.Text,,,, "",,, Passar_Tempo,
                                                     Me.Busca_Operacao)


    End Sub

#End Region

#Region "Botões"

    ''' <summary>
    ''' The handler has no parameters, which VB's relaxed delegates allow. That lets KeyDown call it
    ''' directly for Escape.
    ''' </summary>
    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Cancelou_Entrega())
    End Sub

    Private Sub B_Confirmar_Click(sender As Object, e As RoutedEventArgs) Handles B_Confirmar.Click
        Confirmar_Entrega()
    End Sub

#End Region

#Region "Tela"
    Private Sub B_Dividir_Linha_Click(sender As Object, e As RoutedEventArgs) Handles B_Dividir_Linha.Click

        If Me.Lista_Prod_Serv.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Me.Tela_Raiz_Pedido_Venda_Entrega, Me.Tela_Em_Si_Pedido_Venda_Entrega, "Atenção", "Uma linha deve ser selecionada.",,, False,, ExtraPequeno,, Me.B_Dividir_Linha,,, TextAlignment.Center,,, False)
            Exit Sub
        End If

        Dim Linha_Item As Movimento_Item_Saida
        Dim Tela_Divisao_Item As UC_Movimento_Pedido_Entrega_Divisao_Linha
        Dim Passar_Tempo As Thickness?

        Try
            ' Only SelectedItem is used. With several rows selected, the others are ignored.
            Linha_Item = Me.Lista_Prod_Serv.SelectedItem

            ' Validation signals rejection by throwing, and the Catch below shows the message.
            Call Controlador.Validar_Dividir_Linha(Linha_Item)

            ' The split screen receives the line's balance and its number of decimal places as its
            ' limits.
            Tela_Divisao_Item = New UC_Movimento_Pedido_Entrega_Divisao_Linha(Linha_Item.Linha_Banco_Dados.Saldo, Linha_Item.Linha_Banco_Dados.Qtde_Fracionada_Casas_Decimais)

            Call S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Divisao_Item, Tela_Raiz_Pedido_Venda_Entrega, Tela_Em_Si_Pedido_Venda_Entrega, True, 300, 0, True,, Passar_Tempo, True)
            ' The handler is attached after the screen is shown and runs later, outside the
            ' enclosing Try. That is why it has its own Catch. It hides the split screen, not this
            ' control, before raising Concluiu_Entrega.
            AddHandler Tela_Divisao_Item.Confirmou, Sub(Qtde_Dividir As Decimal)
                                                        Dim Ordem_Tela_Divisao As Integer
                                                        Try
                                                            Ordem_Tela_Divisao = Controlador.Entrega_Parcial(Qtde_Dividir, Tela_Divisao_Item.Quantidade_Maxima)

                                                            S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Tela_Divisao_Item, 300, 0, True, Sub() RaiseEvent Concluiu_Entrega(Ordem_Tela_Divisao))
                                                        Catch Ex As Exception
                                                            Call Dialogo.Exibir(Me.Tela_Raiz_Pedido_Venda_Entrega, Me.Tela_Em_Si_Pedido_Venda_Entrega, "Atenção", Ex.Message,,, False,, ExtraPequeno,, Me.B_Dividir_Linha,,, TextAlignment.Center,,, False)
                                                        End Try
                                                    End Sub

        Catch Ex As Exception
            Call Dialogo.Exibir(Me.Tela_Raiz_Pedido_Venda_Entrega, Me.Tela_Em_Si_Pedido_Venda_Entrega, "Atenção", Ex.Message,,, False,, ExtraPequeno,, Me.B_Dividir_Linha,,, TextAlignment.Center,,, False)
        End Try

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' The popup instance is cached so repeated clicks do not stack popups while one is still open.
    ''' </summary>
    Private _Ajuda_Operacoes As Ajuda_Pedido_Venda_Entrega_Operacoes
    Private Sub B_Ajuda_Operacoes_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Operacoes.MouseUp
        ' The help of the delivery's operation; a new popup opens only when none exists or the last one was closed.
        If _Ajuda_Operacoes Is Nothing OrElse _Ajuda_Operacoes.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Operacoes = New Ajuda_Pedido_Venda_Entrega_Operacoes
            _Ajuda_Operacoes.Mostrar(Me, B_Ajuda_Operacoes, Nothing)
        End If
    End Sub

End Class

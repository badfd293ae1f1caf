Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Utilitarios_Dados.Arquivos_Ajuda
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes
Imports System.Windows.Controls.Primitives

''' <summary>
''' Shortcut overlay on a movement screen. Each button and key only forwards to Tela_Pai, so
''' Tela_Pai must be set before any click or key press.
''' </summary>
Public Class Tela_Movimento_Atalho
    Implements ITela_Filha_Movimento

#Region "Eventos"
    ''' <summary>
    ''' Ocorre quando fecha a tela
    ''' </summary>
    Public Event Fechou_Tela()
#End Region

#Region "Propriedades"
    Private _Tela_Pai As ITela_Movimento
    ''' <summary>
    ''' Tela pai do usercontrol
    ''' </summary>
    Public Property Tela_Pai As ITela_Movimento Implements ITela_Filha_Movimento.Tela_Pai
        Set(value As ITela_Movimento)
            _Tela_Pai = value
        End Set
        Get
            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Variável da tela
    ''' </summary>
    Public ReadOnly Property Grid_Raiz As Grid Implements ITela_Filha_Movimento.Grid_Raiz
        Get
            'Informa qual é o grid raiz
            Return Tela_Raiz
        End Get
    End Property

    ''' <summary>
    ''' Variável da tela
    ''' </summary>
    Public ReadOnly Property Grid_Em_Si As Grid Implements ITela_Filha_Movimento.Grid_Em_Si
        Get
            'Informa qual é o grid em si
            Return Tela_Em_Si
        End Get
    End Property

    ''' <summary>
    ''' Identifica o foco de retorno da tela
    ''' </summary>
    Public ReadOnly Property Retorno_Foco As FrameworkElement Implements ITela_Filha_Movimento.Retorno_Foco
        Get
            Return B_Voltar 'Envia o foco para o botao voltar, para brilhar
        End Get
    End Property
#End Region

#Region "Modulo Funcoes"
    ''' <summary>
    ''' Falls back to B_Voltar when nothing lies to the right, so the caller always gets an element.
    ''' </summary>
    Public Function Predict_Focus() As DependencyObject Implements ITela_Filha_Movimento.Predict_Focus
        'Identifica o control que possui foco
        Dim Tmp_Control As Control = PredictFocus(FocusNavigationDirection.Right)
        If Tmp_Control Is Nothing Then Tmp_Control = B_Voltar
        Return Tmp_Control
    End Function

    Private Sub Tela_Movimento_Atalho_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        'Modificador Shift
        e.Handled = True
        ' The bitwise test is true whenever Shift is down, even with Ctrl or Alt. F3, F6, F7, F8
        ' and Esc ignore Shift and act the same either way.
        Dim Modifier_Shift_UP As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Shift) = ModifierKeys.Shift 'Faco as funcoes F1 - F9 quando pressionar apenas F1 - F9 sem modificador algum, e com shift, F1 - F8
        Select Case e.Key 'Escolhe tecla clicada
            ' Unlike the other keys, the Help branch of F1 does not check IsEnabled, so Help runs
            ' even if its button is disabled.
            Case Key.F1 'Help ou Enviar Email
                If Modifier_Shift_UP Then 'Enviar Email
                    If B_Enviar_Email.IsEnabled Then
                        B_Enviar_Email.Focus()
                        B_Enviar_Email_Click()
                    End If
                Else 'Help
                    ' Each action focuses its button before calling it, so the keyboard path
                    ' leaves focus where a mouse click would.
                    B_Help.Focus()
                    B_Help_Click()
                End If
            Case Key.F2 'Boleto ou email boleto
                If Modifier_Shift_UP Then 'Enviar Ticket Email
                    If B_Enviar_Ticket_Email.IsEnabled Then
                        B_Enviar_Ticket_Email.Focus()
                        B_Enviar_Ticket_Email_Click()
                    End If
                Else
                    If B_Boleto.IsEnabled Then 'Boleto
                        B_Boleto.Focus()
                        B_Boleto_Click()
                    End If
                End If
            Case Key.F3 'Carne Codigo de barras
                If B_Carne_Cod.IsEnabled Then
                    B_Carne_Cod.Focus()
                    B_Carne_Cod_Click()
                End If
            Case Key.F4 'Enviar nfe ou carnê
                If Modifier_Shift_UP Then 'Enviar Nfe
                    If B_Enviar_nfe.IsEnabled Then
                        B_Enviar_nfe.Focus()
                        B_Enviar_nfe_Click()
                    End If
                Else 'Carnê
                    If B_Carne.IsEnabled Then
                        B_Carne.Focus()
                        B_Carne_Click()
                    End If
                End If
            Case Key.F5 'Enviar nfce ou limpar
                If Modifier_Shift_UP Then 'Enviar Nfce
                    If B_Enviar_nfce.IsEnabled Then
                        B_Enviar_nfce.Focus()
                        B_Enviar_nfce_Click()
                    End If
                Else 'Limpar
                    If B_Limpar.IsEnabled Then
                        B_Limpar.Focus()
                        B_Limpar_Click()
                    End If
                End If
            Case Key.F6 'Ticket
                If B_Ticket.IsEnabled Then
                    B_Ticket.Focus()
                    B_Ticket_Click()
                End If
            Case Key.F7 'Fatura
                If B_Fatura.IsEnabled Then
                    B_Fatura.Focus()
                    B_Fatura_Click()
                End If
            Case Key.F8 'Folha de despacho
                If B_Folha_Despacho.IsEnabled Then
                    B_Folha_Despacho.Focus()
                    B_Folha_Despacho_Click()
                End If
            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    B_Voltar.Focus()
                    B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub
#End Region

#Region "Botões"

    Private Sub B_Boleto_Click() Handles B_Boleto.Click
        'Chama a fucao boleto laser da tela pai
        Tela_Pai.Boleto_Laser()
    End Sub

    Private Sub B_Carne_Click() Handles B_Carne.Click
        'Chama a funcao Carne
        Tela_Pai.Carne()
    End Sub

    Private Sub B_Carne_Cod_Click() Handles B_Carne_Cod.Click
        'Chama a fucao para imprimir o carnê em codigo de barras
        Tela_Pai.Carne_Codigo_Barras()
    End Sub

    Private Sub B_Enviar_Email_Click() Handles B_Enviar_Email.Click
        Tela_Pai.Enviar_Email()
    End Sub

    Private Sub B_Enviar_nfce_Click() Handles B_Enviar_nfce.Click
        Tela_Pai.Enviar_NFCe()
    End Sub

    Private Sub B_Enviar_nfe_Click() Handles B_Enviar_nfe.Click
        Tela_Pai.Enviar_NFe()
    End Sub

    Private Sub B_Enviar_Ticket_Email_Click() Handles B_Enviar_Ticket_Email.Click
        Tela_Pai.Enviar_Ticket_PDF_Email()
    End Sub

    Private Sub B_Fatura_Click() Handles B_Fatura.Click
        Tela_Pai.Fatura()
    End Sub

    Private Sub B_Folha_Despacho_Click() Handles B_Folha_Despacho.Click
        Tela_Pai.Folha_Despacho()
    End Sub

    Private Sub B_Ticket_Click() Handles B_Ticket.Click
        Tela_Pai.Ticket() 'Chama a fucao ticket
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        'Fecha a tela
        Ocultar_Tela(Me, 300, 0, , AddressOf Fechar) '(animacao do unload)
    End Sub

    ''' <summary>
    ''' Shares the hide animation with Voltar but then only clears the parent. It neither moves
    ''' focus nor raises Fechou_Tela.
    ''' </summary>
    Private Sub B_Limpar_Click() Handles B_Limpar.Click
        'Fecha a tela
        Ocultar_Tela(Me, 300, 0, , AddressOf Limpar) '(animacao do unload)
    End Sub

    ''' <summary>
    ''' Runs only as the callback of the hide animation. Focus goes to the first UserControl found
    ''' in the parent's root grid, or the parent picks the next control when there is none.
    ''' Fechou_Tela is raised only after that.
    ''' </summary>
    Private Sub Fechar()
        'Mova o foco
        Dim Filho_Encontrado = Tela_Pai.Grid_Raiz.Children.Cast(Of Object).Where(Function(Filho As Object) TypeOf Filho Is UserControl).Select(Function(Filho As Object) Filho).FirstOrDefault
        If Filho_Encontrado IsNot Nothing Then
            CType(Filho_Encontrado, UserControl).MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        Else
            Tela_Pai.Mover_Foco_Proximo()
        End If

        RaiseEvent Fechou_Tela()
    End Sub
    Private Sub Limpar()
        Tela_Pai.Limpar()
    End Sub

    Private Sub B_Help_Click() Handles B_Help.Click
        'Chama tela de ajuda
        Abrir_Ajuda(Tela_Pai.Tela_Enum)
    End Sub
#End Region

    ''' <summary>
    ''' Moves focus into the panel on load, because WPF routes KeyDown from the focused element and
    ''' the shortcuts would not fire without it.
    ''' </summary>
    Private Sub Tela_Movimento_Atalho_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        'Envia o foco para o proximo controle
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

End Class

' A WPF user control that asks for a quantity to split off from a balance and passes the result to
' its host through events. The constructor stores the maximum and the fractional value and binds
' the control to itself, so each property setter raises PropertyChanged for the XAML bindings. The
' confirm button's validation handler checks the typed quantity and raises Confirmou only for an
' accepted value. Going back plays the hide animation first and raises Cancelou when it finishes.
' F2 and Escape act as shortcuts for the two buttons.
Imports S9_Funcoes.Modulo_Vars_de_Sessao
Imports System.Windows.Media.Animation
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Input

Public Class UC_Movimento_Pedido_Entrega_Divisao_Linha
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Eventos"

    ''' <summary>
    ''' The quantity passed here is always non-zero and strictly less than Quantidade_Maxima,
    ''' because the validation handler rejects every other value before raising the event.
    ''' </summary>
    Public Event Confirmou(Quantidade As Decimal)
    Public Event Cancelou()

#End Region '         | Fim - Eventos    

#Region "Propriedades"

    Private _Quantidade_Maxima As Decimal
    Public Property Quantidade_Maxima As Decimal
        Get
            Return Me._Quantidade_Maxima
        End Get
        Set(value As Decimal)
            Me._Quantidade_Maxima = value
            Me.Envia_Propriedade_Alterada("Quantidade_Maxima")
        End Set
    End Property

    Private _Quantidade_Informada As Decimal
    Public Property Quantidade_Informada As Decimal
        Get
            Return Me._Quantidade_Informada
        End Get
        Set(value As Decimal)
            Me._Quantidade_Informada = value
            Me.Envia_Propriedade_Alterada("Quantidade_Informada")
        End Set
    End Property

    Private _Quantidade_Fracionada As Decimal
    Public Property Quantidade_Fracionada As Decimal
        Get
            Return Me._Quantidade_Fracionada
        End Get
        Set(value As Decimal)
            Me._Quantidade_Fracionada = value
            Me.Envia_Propriedade_Alterada("Quantidade_Fracionada")
        End Set
    End Property

#End Region '         | Fim - Propriedades


    Public Sub New(ByVal Saldo As Decimal, Fracionada As Integer)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Insira qualquer inicialização após a chamada InitializeComponent().
        Me.Quantidade_Maxima = Saldo
        Me.Quantidade_Fracionada = Fracionada

        ' The control is its own binding source, so XAML bindings read these properties directly.
        Me.DataContext = Me

    End Sub


    Private Sub B_Confirmar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Confirmar.Valida_Gravacao

        ' The flag starts as an error so that every Exit Sub and the Catch block leave the save
        ' marked as failed. Only the full success path clears it.
        e.Ocorreu_Erro = True

        Try

            Dim ValorDigitado As Decimal

            Dim Erro As String = "O campo 'Quantidade' deve ser preenchido."

            ' Empty text or a value equal to zero gets the required-field message. Text that is
            ' not numeric makes CDbl throw, which lands in the Catch. A negative value passes this
            ' check.
            If Not IsNothing(Me.Qtde.Text) AndAlso Me.Qtde.Text <> "" AndAlso CDbl(Me.Qtde.Text) <> 0 Then

                ValorDigitado = CDec(Me.Qtde.Text)

                ' With a maximum of 10, both 12 and 10 are rejected and 9.5 is accepted. The value
                ' must stay strictly below the balance.
                If ValorDigitado > Quantidade_Maxima Then
                    Dialogo.Exibir(Me.Tela_Raiz, Tela_Em_Si, "Atenção", "O campo 'Quantidade' não pode ser superior ao saldo deste produto.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Auto, Nothing, Me.Qtde, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)
                    Exit Sub
                ElseIf ValorDigitado = Quantidade_Maxima Then
                    Dialogo.Exibir(Me.Tela_Raiz, Tela_Em_Si, "Atenção", "O campo 'Quantidade' não pode ser igual ao saldo deste produto.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Auto, Nothing, Me.Qtde, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)
                    Exit Sub
                End If

                ' Handlers run before the flag is cleared, so any work they do happens while the
                ' save is still marked as failed.
                RaiseEvent Confirmou(ValorDigitado)

                e.Ocorreu_Erro = False

            Else

                Dialogo.Exibir(Me.Tela_Raiz, Tela_Em_Si, "Atenção", Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Auto, Nothing, Me.Qtde, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)
                ' The message is also attached to the field, as well as being shown in the dialog.
                Me.Qtde.Mensagem_Erro = Erro
                Exit Sub

            End If

        Catch ex As Exception

            Dialogo.Exibir(Me.Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Auto, Nothing, Me.Qtde, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)

        End Try

    End Sub

    Private Sub Rotina_Gravar()

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Cancelou is raised from the completion callback, so the host is notified only after the
        ' 300 hide animation ends.
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Cancelou(), False, Nothing)

    End Sub

    Private Sub UC_Movimento_Pedido_Entrega_Divisao_Linha_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Every key is marked handled first, and Case Else undoes this so that unlisted keys keep
        ' propagating.
        e.Handled = True

        Select Case e.Key

            Case Key.F2
                If Me.B_Confirmar.IsEnabled Then
                    Me.B_Confirmar.Gravar(False)
                End If

            Case Key.Escape
                If Me.B_Voltar.IsEnabled Then
                    Me.B_Voltar_Click()
                End If

            Case Else
                e.Handled = False
        End Select

    End Sub

    Public Sub UC_Movimento_Pedido_Entrega_Divisao_Linha_Loaded() Handles Me.Loaded
        ' A Static local keeps its value per instance across calls. Because of this, focus moves
        ' to Qtde only on the first Loaded event, even if the control is loaded again.
        Static Carregada As Boolean = False

        If Carregada Then
            Exit Sub
        Else
            Carregada = True
        End If

        Me.Qtde.Focus()

    End Sub

    Public Sub Envia_Propriedade_Alterada(ByVal Propriedade As String)

        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(Propriedade))

    End Sub

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

End Class

' A WPF user control for confirming the postponement of a collection step. The confirm path
' validates the Historico and Prorrogado_Para fields, then postpones the step's charges through
' the parent screen's controller and saves the shared entity context. It then hides the control
' with an animation and raises Sucesso. Cancel hides it and raises Fechou_Tela. F2 and Escape act
' as the two buttons.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Classes.Extensoes
Imports S9_Funcoes

Public Class UC_Passo_Prorrogar_Passo

    Private _Tela_Pai As Tela_Cobranca_Manutencao
    ''' <summary>
    ''' Walks up the visual tree on first access and caches the result, so the control must already
    ''' be hosted inside a Tela_Cobranca_Manutencao.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As Tela_Cobranca_Manutencao
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Cobranca_Manutencao)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property

    Public ReadOnly Property Controlador_Prorrogar As Classe_Cobranca_Manutencao_Prorrogar_Passo
        Get
            Return Tela_Pai.Controlador.Detalhe_Passo_Prorrogar
        End Get
    End Property


    Public Event Fechou_Tela()
    Public Event Sucesso()


    Private Sub UC_Passo_Prorrogar_Passo_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled starts True and is reset in Case Else, so only F2 and Escape are consumed. The
        ' IsEnabled checks keep the shortcuts from firing a disabled button.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Confirmar_Prorrogar_Passo.IsEnabled Then B_Confirmar_Prorrogar_Passo_Click()
            Case Key.Escape
                If B_Cancelar_Prorrogar_Passo.IsEnabled Then B_Cancelar_Prorrogar_Passo_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub
    Private Sub UC_Passo_Prorrogar_Passo_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance, so focus moves only on this
        ' control's first Loaded event.
        Static _focusMoved As Boolean = False
        If _focusMoved Then Exit Sub
        _focusMoved = True
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub


    Private Sub B_Confirmar_Prorrogar_Passo_Click() Handles B_Confirmar_Prorrogar_Passo.Click
        Prorrogar_Passo()
    End Sub
    Private Sub Prorrogar_Passo()

        ' Nothing is changed when validation fails.
        If Not Validar_Tabs(Me, New List(Of Control)({Historico, Prorrogado_Para})) Then
            Exit Sub
        End If

        Try

            Controlador_Prorrogar.Passo.Cobrancas.Prorrogar_Data_Prevista_Cobrancas_Passo(Controlador_Prorrogar.Passo)
            Conexao.Entidade_Context.SaveChanges()

            S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                                           RaiseEvent Sucesso()
                                                                       End Sub, False, Nothing)

        Catch ex As Exception
            Dim aviso_retorno_opcional As S9_Funcoes.Dialogo.CallBack_Opcional = Nothing
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Modal_Padrao, Nothing, B_Confirmar_Prorrogar_Passo, aviso_retorno_opcional, "", TextAlignment.Center, False, True, False)
            ' Discards the pending in-memory postponement so a later SaveChanges on the shared
            ' context does not persist it.
            Conexao.Entidade_Context.RejectChanges()
        End Try


    End Sub
    Private Sub B_Cancelar_Prorrogar_Passo_Click() Handles B_Cancelar_Prorrogar_Passo.Click
        ' Fechou_Tela is raised from the hide-animation callback rather than directly.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                                       RaiseEvent Fechou_Tela()
                                                                   End Sub, False, Nothing)
    End Sub

End Class

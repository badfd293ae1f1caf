' Shows a delete confirmation panel, but only when the current branch does not use fiscal modules
' (if that check is on) and the user has permission for the given screen. The result is reported
' through events. Mostar runs the checks, stores the element that should get focus back, and shows
' the panel. Both buttons hide the panel through Ocultar_Tela. Only inside the callback passed to
' it do they restore focus and raise Confirmou_Exclusao or Cancelou_Exclusao, so listeners react
' after the hide. Escape takes the cancel path.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Funcoes

Public Class Tela_Confirmar_Apagar

    Public Event Confirmou_Exclusao()
    Public Event Cancelou_Exclusao()

    ''' <summary>
    ''' Set by Mostar only after both checks pass; when Nothing, closing leaves focus where it is.
    ''' </summary>
    Private _Retorno_Foco As UIElement

    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click
        Ocultar_Tela(Me, 300, 0, True, New Animacoes.Opacidade_CallBack(Sub()
                                                                           If _Retorno_Foco IsNot Nothing Then _Retorno_Foco.Focus()
                                                                           RaiseEvent Cancelou_Exclusao()
                                                                       End Sub), False, Nothing)
    End Sub

    Private Sub B_Apagar_Click() Handles B_Apagar.Click
        Ocultar_Tela(Me, 300, 0, True, New Animacoes.Opacidade_CallBack(Sub()
                                                                           If _Retorno_Foco IsNot Nothing Then _Retorno_Foco.Focus()
                                                                           RaiseEvent Confirmou_Exclusao()
                                                                       End Sub), False, Nothing)
    End Sub

    Private Sub Tela_Confirmar_Apagar_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape is marked handled so it stops routing to outer screens, then it follows the same
        ' hide, focus and event steps as the cancel button.
        If e.Key = System.Windows.Input.Key.Escape Then
            e.Handled = True
            B_Cancelar_Click()
        End If
    End Sub

    Private Sub Tela_Confirmar_Apagar_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value across calls, so Cancel gets the initial focus only on
        ' the first Loaded event; later Loaded events return at once.
        Static _Loaded As Boolean
        If _Loaded Then
            Exit Sub
        Else
            _Loaded = True
        End If
        B_Cancelar.Focus()
    End Sub

    Public Sub Mostar(ByVal Container As Grid, ByVal Container_Desabilitar As Grid, ByVal Nome_Tela_Seguranca As String, ByVal Retorno_Foco As UIElement, Optional Verificar_Fiscais As Boolean = True)
        ' When the check is enabled and the branch emits fiscal documents, a notice dialog is
        ' shown instead, and the method leaves without showing the panel or storing the focus
        ' target.
        If Verificar_Fiscais Then
            If Ambiente.Filial_Atual.Instancia.Utilizo_Modulos_Fiscais Then
                Dialogo.Exibir(Container, Container_Desabilitar, "Atenção", "Por utilizar o sistema nesta filial para emissão de documentos fiscais, esta função está desabilitada.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Small, Nothing, Retorno_Foco, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If
        End If

        ' Retorno_Foco must be a Control or Nothing, because DirectCast throws for any other
        ' UIElement; if permission is denied, nothing is shown.
        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, Nome_Tela_Seguranca, Seguranca.Classe_Segurancas.Tipo_Funcao.A, DirectCast(Retorno_Foco, Control), "", True) Then Exit Sub
        _Retorno_Foco = Retorno_Foco

        Exibir_Tela(Me, Container, Container_Desabilitar, True, 150, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

End Class

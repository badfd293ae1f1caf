' Lets the user replace an operation's code with a new one, showing the current code that the
' constructor receives. The new-code box accepts only digits, and OK is enabled only while the
' dirty checker reports changes inside Grid_Conteudo. OK (or F2) checks the value against zero,
' against the parent's current code and against codes already in use through Tela_Pai.Controlador,
' then raises Confirmou_Alteracao and hides the control as Cancel (or Escape) does. Tela_Pai must
' be set before OK is pressed.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Data.Linq.SqlClient
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Mensagens
Imports S9_Telas.Controles_Ajuda
Imports S9_Funcoes

Partial Public Class UC_Operacoes_Altera_Codigo

#Region "Variáveis Públicas"

    ''' <summary>
    ''' Raised only after every check in B_Ok_Click passes; subscribers receive the new code and
    ''' carry out the change themselves.
    ''' </summary>
    Event Confirmou_Alteracao(ByVal Novo_Codigo As Long)

    Public Property Tela_Pai As Tela_Operacoes

#End Region

#Region "Vars Privadas"

    WithEvents _DChecker As S9_DirtyChecker.DirtyChecker

#End Region

#Region "Inicializações"

    Public Sub New(ByVal Codigo As Long)

        ' Essa chamada é requerida pelo designer.
        Me.InitializeComponent()

        Codigo_Atual.Text = Codigo

    End Sub

#End Region

#Region "Confirmação da alteração do código"

    ''' <summary>
    ''' Função que bloqueia letras e outros simbolos que não são números inteiros
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Novo_Codigo_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Novo_Codigo.PreviewTextInput
        ' Marking the event handled stops the rejected character from reaching the text box.
        If S9_Funcoes.Funcoes.Verifica_Tecla_Integer(e.Text, False) = String.Empty Then
            e.Handled = True
        End If
    End Sub

    Private Sub B_Ok_Click() Handles B_Ok.Click

        ' Round-tripping through Decimal normalizes the text, so "007" becomes "7" before the
        ' comparisons and the duplicate lookup.
        If IsNumeric(Novo_Codigo.Text) Then Novo_Codigo.Text = CDec(Novo_Codigo.Text).ToString

        ' Empty or non-numeric text, zero and negatives all stop here with a warning.
        If Not IsNumeric(Novo_Codigo.Text) OrElse CDec(Novo_Codigo.Text) <= 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O campo '" & "Novo Código" &
                             "' só pode possuir valores maiores que 0. Favor corrigir.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Novo_Codigo, Nothing, "", TextAlignment.Center, False, True, False)
        ElseIf CDbl(Novo_Codigo.Text) = Tela_Pai.Controlador.Linha.Codigo Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O código informado é igual ao atual. Favor corrigir.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Novo_Codigo, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            ' An empty result means no other operation uses the code; otherwise the returned text
            ' names the conflicting operation in the message.
            Dim Codigo_Repitido As String = Tela_Pai.Controlador.Busca_Codigo_Repitido(Novo_Codigo.Text)

            If Codigo_Repitido <> "" Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O código informado já está em uso pela operação " & Codigo_Repitido & ".", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Novo_Codigo, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If

            ' The Double is narrowed to the event's Long parameter, and the control then closes
            ' through the same path as Cancel.
            RaiseEvent Confirmou_Alteracao(CDbl(Novo_Codigo.Text))
            B_Cancelar_Click()
        End If
    End Sub

    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click
        ' Hides the control and then moves focus forward from the parent screen so keyboard focus
        ' is not left on the hidden control.
        Ocultar_Tela(Me, 300, 0, True, Sub() Me.Tela_Pai.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)), False, Nothing)
    End Sub

    Private Sub Codigo_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Novo_Codigo.PreviewKeyDown
        ' Space is blocked at key level because in WPF a space typically does not arrive through
        ' PreviewTextInput.
        If e.Key = Key.Space Then
            e.Handled = True
        End If
    End Sub

#End Region

#Region "Eventos Diversos"

    Private Sub Tela_Operacoes_Altera_Codigo_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The Static flag persists for this instance, so focus and dirty-checker setup run only on
        ' the first Loaded even if the control is reloaded.
        Static Primeira_Vez As Boolean = False

        If Primeira_Vez Then Exit Sub
        Primeira_Vez = True

        Novo_Codigo.Focus()
        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = CType(Grid_Conteudo, Windows.UIElement)
        _DChecker.Start()
    End Sub

    Private Sub Tela_Operacoes_Altera_Codigo_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' F2 and Escape mirror the buttons but respect their IsEnabled state; F11 is swallowed,
        ' and all other keys pass on.
        If e.Key = Key.F2 Then
            e.Handled = True
            If B_Ok.IsEnabled Then B_Ok_Click()
        ElseIf e.Key = Key.Escape Then
            e.Handled = True
            If B_Cancelar.IsEnabled Then B_Cancelar_Click()
        ElseIf e.Key = Key.F11 Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

#End Region


    Dim B_Ajuda_Alterar_Codigo_Op_Entrada_ As Ajuda_Alterar_Codigo_Op_Entrada

    Private Sub B_Ajuda_Alterar_Codigo_Op_Entrada_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Alterar_Codigo_Op_Entrada.MouseUp
        ' A new help popup is created only when none exists or the previous one is closed, so
        ' repeated clicks do not stack popups.
        If B_Ajuda_Alterar_Codigo_Op_Entrada_ Is Nothing OrElse B_Ajuda_Alterar_Codigo_Op_Entrada_.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            B_Ajuda_Alterar_Codigo_Op_Entrada_ = New Ajuda_Alterar_Codigo_Op_Entrada
            B_Ajuda_Alterar_Codigo_Op_Entrada_.Mostrar(Me, Me.B_Ajuda_Alterar_Codigo_Op_Entrada, Nothing)
        End If
    End Sub

    Dim B_Ajuda_Alterar_Codigo_Op_Saida_ As Ajuda_Alterar_Codigo_Op_Saida

    Private Sub B_Ajuda_Alterar_Codigo_Op_Saida_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Alterar_Codigo_Op_Saida.MouseUp
        If B_Ajuda_Alterar_Codigo_Op_Saida_ Is Nothing OrElse B_Ajuda_Alterar_Codigo_Op_Saida_.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            B_Ajuda_Alterar_Codigo_Op_Saida_ = New Ajuda_Alterar_Codigo_Op_Saida
            B_Ajuda_Alterar_Codigo_Op_Saida_.Mostrar(Me, Me.B_Ajuda_Alterar_Codigo_Op_Saida, Nothing)
        End If
    End Sub

    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' OK follows the dirty state, so it is enabled only once the content has changed.
        B_Ok.IsEnabled = e.Dirty
    End Sub

End Class

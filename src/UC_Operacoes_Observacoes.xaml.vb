' Gives each of three observation text boxes an autocomplete popup and wires up the help buttons
' beside them. Typing "<" in a box opens its popup at the caret, with focus on a list of
' substitution codes and the first entry selected. Enter, Tab, Space or a mouse click writes the
' chosen entry's Codigo into the box at the caret, and Escape closes the popup without inserting
' anything. The Observacoes, Carga_Tributaria and FCI regions repeat the same four handlers, each
' with its own popup, list and text box.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls

Public Class UC_Operacoes_Observacoes

    ''' <summary>
    ''' Backing field for Tela_Pai; this class only stores it and hands it back.
    ''' </summary>
    Private _Tela_Pai As Tela_Operacoes

#Region "Uteis"
    Public Property Tela_Pai() As Tela_Operacoes
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Operacoes)
            _Tela_Pai = value
        End Set
    End Property
#End Region

#Region "Janelas de ajuda"
    ''' <summary>
    ''' Each help button keeps its own popup in a Static local. That local belongs to this method on
    ''' this control instance, so it survives between clicks, and other buttons never share it.
    ''' </summary>
    Private Sub B_Ajuda_Observacoes_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Observacoes.MouseUp
        Static Ajuda_Observacoes_Op_Saida As Ajuda_Observacoes_Op_Saida
        ' A new help popup is built only when none exists yet or the previous one is closing, so
        ' repeated clicks while one is open do nothing.
        If Ajuda_Observacoes_Op_Saida Is Nothing OrElse Ajuda_Observacoes_Op_Saida.Situacao = JaltaRioPopup_Situacao.Fechando Then
            Ajuda_Observacoes_Op_Saida = New Ajuda_Observacoes_Op_Saida
            Ajuda_Observacoes_Op_Saida.Mostrar(Me, B_Ajuda_Observacoes)
        End If
    End Sub
    Private Sub B_Ajuda_Substituicoes_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Substituicoes.MouseUp
        Static Ajuda_Observacoes_Substituicoes_Op_Entrada As Ajuda_Observacoes_Substituicoes_Op_Entrada
        If Ajuda_Observacoes_Substituicoes_Op_Entrada Is Nothing OrElse Ajuda_Observacoes_Substituicoes_Op_Entrada.Situacao = JaltaRioPopup_Situacao.Fechando Then
            Ajuda_Observacoes_Substituicoes_Op_Entrada = New Ajuda_Observacoes_Substituicoes_Op_Entrada
            Ajuda_Observacoes_Substituicoes_Op_Entrada.Mostrar(Me, B_Ajuda_Substituicoes)
        End If
    End Sub
    Private Sub B_Ajuda_Observacoes_Entrada_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Observacoes_Entrada.MouseUp
        Static Ajuda_Observacoes_Op_Entrada As Ajuda_Observacoes_Op_Entrada
        If Ajuda_Observacoes_Op_Entrada Is Nothing OrElse Ajuda_Observacoes_Op_Entrada.Situacao = JaltaRioPopup_Situacao.Fechando Then
            Ajuda_Observacoes_Op_Entrada = New Ajuda_Observacoes_Op_Entrada
            Ajuda_Observacoes_Op_Entrada.Mostrar(Me, B_Ajuda_Observacoes_Entrada)
        End If
    End Sub
    Private Sub B_Ajuda_Substituicoes_Entrada_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Substituicoes_Entrada.MouseUp
        Static Ajuda_Observacoes_Substituicoes_Op_Entrada As Ajuda_Observacoes_Substituicoes_Op_Entrada
        If Ajuda_Observacoes_Substituicoes_Op_Entrada Is Nothing OrElse Ajuda_Observacoes_Substituicoes_Op_Entrada.Situacao = JaltaRioPopup_Situacao.Fechando Then
            Ajuda_Observacoes_Substituicoes_Op_Entrada = New Ajuda_Observacoes_Substituicoes_Op_Entrada
            Ajuda_Observacoes_Substituicoes_Op_Entrada.Mostrar(Me, B_Ajuda_Substituicoes_Entrada)
        End If
    End Sub
    Private Sub B_Ajuda_Substituicoes_Saida_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Substituicoes_Saida.MouseUp
        Static Ajuda_Observacoes_Substituicoes_Op_Saida As Ajuda_Observacoes_Substituicoes_Op_Saida
        If Ajuda_Observacoes_Substituicoes_Op_Saida Is Nothing OrElse Ajuda_Observacoes_Substituicoes_Op_Saida.Situacao = JaltaRioPopup_Situacao.Fechando Then
            Ajuda_Observacoes_Substituicoes_Op_Saida = New Ajuda_Observacoes_Substituicoes_Op_Saida
            Ajuda_Observacoes_Substituicoes_Op_Saida.Mostrar(Me, B_Ajuda_Substituicoes_Saida)
        End If
    End Sub
#End Region

#Region "Popup intellisense Observações"
    ''' <summary>
    ''' Anchors the popup to the Observacoes box and places it at the rectangle the caller passes
    ''' in, which is normally the caret.
    ''' </summary>
    Private Sub Exibe_Popup(ByVal placementRect As Rect)
        Popup_Intellisense.PlacementTarget = Observacoes
        Popup_Intellisense.PlacementRectangle = placementRect
        Popup_Intellisense.IsOpen = True

        ' Focus goes to the list first, then moves to the next element inside it, so arrow keys
        ' steer the list rather than the text box.
        List_Observacao_Substituicao.Focus()
        List_Observacao_Substituicao.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        ' Preselecting the first entry lets Enter, Tab or Space insert a code without any
        ' navigation.
        List_Observacao_Substituicao.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Closes the popup and inserts the selected entry's Codigo at the current caret position of
    ''' Observacoes. It relies on the selection that Exibe_Popup sets, and it reads Codigo
    ''' late-bound from SelectedItem.
    ''' </summary>
    Private Sub Insere_Texto()
        Popup_Intellisense.IsOpen = False

        If List_Observacao_Substituicao Is Nothing Then Exit Sub

        Dim Codigo = List_Observacao_Substituicao.SelectedItem.Codigo.ToString()
        ' The caret is saved before Text is replaced, because assigning Text does not keep the
        ' caret where it was.
        Dim posicao = Observacoes.CaretIndex

        Observacoes.Text = Observacoes.Text.Insert(posicao, Codigo)
        Observacoes.Focus()
        ' Puts the caret just after the inserted code. For example, text "abc" with caret 1 and
        ' code "<X>" becomes "a<X>bc" with caret 1 + 3 = 4.
        Observacoes.CaretIndex = posicao + Codigo.Length
    End Sub
    Private Sub Popup_Intellisense_KeyDown(sender As Object, e As KeyEventArgs) Handles Popup_Intellisense.KeyDown
        ' Marked handled up front so Enter, Tab, Space and Escape do not reach the list or move
        ' focus. The Else branch gives every other key back, so arrows and paging still navigate
        ' the list.
        e.Handled = True

        If e.Key = Key.Enter OrElse e.Key = Key.Tab OrElse e.Key = Key.Space Then
            Insere_Texto()
        ElseIf e.Key = Key.Escape Then
            ' The caret is read before the popup closes and written back after focus returns to
            ' the box, so cancelling leaves the cursor where the user left it.
            Dim Posicao = Observacoes.CaretIndex
            Popup_Intellisense.IsOpen = False
            Observacoes.Focus()
            Observacoes.CaretIndex = Posicao
        Else
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' A click inserts only when the list has a selection; otherwise the popup stays open. The body
    ''' repeats Insere_Texto.
    ''' </summary>
    Private Sub Popup_Intellisense_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles Popup_Intellisense.MouseLeftButtonUp
        If List_Observacao_Substituicao.SelectedItem IsNot Nothing Then
            Popup_Intellisense.IsOpen = False

            If List_Observacao_Substituicao Is Nothing Then Exit Sub

            Dim Codigo = List_Observacao_Substituicao.SelectedItem.Codigo.ToString()
            Dim posicao = Observacoes.CaretIndex

            Observacoes.Text = Observacoes.Text.Insert(posicao, Codigo)
            Observacoes.Focus()
            Observacoes.CaretIndex = posicao + Codigo.Length
        End If
    End Sub
    ''' <summary>
    ''' The event is left unhandled, so the "&lt;" keystroke still goes on to the text box as
    ''' normal.
    ''' </summary>
    Private Sub Observacoes_PreviewTextInput(sender As Object, e As Input.TextCompositionEventArgs) Handles Observacoes.PreviewTextInput
        If e.Text = "<" Then
            ' GetRectFromCharacterIndex with trailing edge True returns the caret's rectangle
            ' inside Observacoes, which Exibe_Popup uses as the placement rectangle.
            Exibe_Popup(Observacoes.GetRectFromCharacterIndex(Observacoes.CaretIndex, True))
        End If
    End Sub
#End Region

#Region "Popup intellisense Carga Tributaria"
    ''' <summary>
    ''' Same as Exibe_Popup, but anchored to Observacoes_Carga_Tributaria and focusing its own list.
    ''' </summary>
    Private Sub Exibe_Popup_Carga_Tributaria(ByVal placementRect As Rect)
        Popup_Intellisense_Carga_Tributaria.PlacementTarget = Observacoes_Carga_Tributaria
        Popup_Intellisense_Carga_Tributaria.PlacementRectangle = placementRect
        Popup_Intellisense_Carga_Tributaria.IsOpen = True

        List_Observacao_Substituicao_Carga_Tributaria.Focus()
        List_Observacao_Substituicao_Carga_Tributaria.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        List_Observacao_Substituicao_Carga_Tributaria.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Inserts the selected Codigo at the caret of Observacoes_Carga_Tributaria and restores the
    ''' caret after it, as Insere_Texto does.
    ''' </summary>
    Private Sub Insere_Texto_Carga_Tributaria()
        Popup_Intellisense_Carga_Tributaria.IsOpen = False

        If List_Observacao_Substituicao_Carga_Tributaria Is Nothing Then Exit Sub

        Dim Codigo = List_Observacao_Substituicao_Carga_Tributaria.SelectedItem.Codigo.ToString()
        Dim posicao = Observacoes_Carga_Tributaria.CaretIndex

        Observacoes_Carga_Tributaria.Text = Observacoes_Carga_Tributaria.Text.Insert(posicao, Codigo)
        Observacoes_Carga_Tributaria.Focus()
        Observacoes_Carga_Tributaria.CaretIndex = posicao + Codigo.Length
    End Sub
    ''' <summary>
    ''' Same key rules as the Observacoes popup: Enter, Tab and Space insert, Escape cancels and
    ''' keeps the caret, and any other key passes through to the list.
    ''' </summary>
    Private Sub Popup_Intellisense_Carga_Tributaria_KeyDown(sender As Object, e As KeyEventArgs) Handles Popup_Intellisense_Carga_Tributaria.KeyDown
        e.Handled = True

        If e.Key = Key.Enter OrElse e.Key = Key.Tab OrElse e.Key = Key.Space Then
            Insere_Texto_Carga_Tributaria()
        ElseIf e.Key = Key.Escape Then
            Dim Posicao = Observacoes_Carga_Tributaria.CaretIndex
            Popup_Intellisense_Carga_Tributaria.IsOpen = False
            Observacoes_Carga_Tributaria.Focus()
            Observacoes_Carga_Tributaria.CaretIndex = Posicao
        Else
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' A click inserts only when there is a selection; the body repeats
    ''' Insere_Texto_Carga_Tributaria.
    ''' </summary>
    Private Sub Popup_Intellisense_Carga_Tributaria_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles Popup_Intellisense_Carga_Tributaria.MouseLeftButtonUp
        If List_Observacao_Substituicao_Carga_Tributaria.SelectedItem IsNot Nothing Then
            Popup_Intellisense_Carga_Tributaria.IsOpen = False

            If List_Observacao_Substituicao_Carga_Tributaria Is Nothing Then Exit Sub

            Dim Codigo = List_Observacao_Substituicao_Carga_Tributaria.SelectedItem.Codigo.ToString()
            Dim posicao = Observacoes_Carga_Tributaria.CaretIndex

            Observacoes_Carga_Tributaria.Text = Observacoes_Carga_Tributaria.Text.Insert(posicao, Codigo)
            Observacoes_Carga_Tributaria.Focus()
            Observacoes_Carga_Tributaria.CaretIndex = posicao + Codigo.Length
        End If
    End Sub
    ''' <summary>
    ''' "&lt;" in the Carga_Tributaria box opens its own popup at the caret; the Observacoes popup
    ''' is not affected.
    ''' </summary>
    Private Sub Observacoes_Carga_Tributaria_PreviewTextInput(sender As Object, e As Input.TextCompositionEventArgs) Handles Observacoes_Carga_Tributaria.PreviewTextInput
        If e.Text = "<" Then
            Exibe_Popup_Carga_Tributaria(Observacoes_Carga_Tributaria.GetRectFromCharacterIndex(Observacoes_Carga_Tributaria.CaretIndex, True))
        End If
    End Sub
#End Region

#Region "Popup intellisense FCI"
    ''' <summary>
    ''' Same as Exibe_Popup, but anchored to Observacoes_FCI with the FCI list preselected at index
    ''' 0.
    ''' </summary>
    Private Sub Exibe_Popup_FCI(ByVal placementRect As Rect)
        Popup_Intellisense_FCI.PlacementTarget = Observacoes_FCI
        Popup_Intellisense_FCI.PlacementRectangle = placementRect
        Popup_Intellisense_FCI.IsOpen = True

        List_Observacao_Substituicao_FCI.Focus()
        List_Observacao_Substituicao_FCI.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        List_Observacao_Substituicao_FCI.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Inserts the selected Codigo into Observacoes_FCI at the saved caret, then moves the caret
    ''' past the inserted text.
    ''' </summary>
    Private Sub Insere_Texto_FCI()
        Popup_Intellisense_FCI.IsOpen = False

        If List_Observacao_Substituicao_FCI Is Nothing Then Exit Sub

        Dim Codigo = List_Observacao_Substituicao_FCI.SelectedItem.Codigo.ToString()
        Dim posicao = Observacoes_FCI.CaretIndex

        Observacoes_FCI.Text = Observacoes_FCI.Text.Insert(posicao, Codigo)
        Observacoes_FCI.Focus()
        Observacoes_FCI.CaretIndex = posicao + Codigo.Length
    End Sub
    ''' <summary>
    ''' Same key handling as the other two popups, applied to the FCI popup and text box.
    ''' </summary>
    Private Sub Popup_Intellisense_FCI_KeyDown(sender As Object, e As KeyEventArgs) Handles Popup_Intellisense_FCI.KeyDown
        e.Handled = True

        If e.Key = Key.Enter OrElse e.Key = Key.Tab OrElse e.Key = Key.Space Then
            Insere_Texto_FCI()
        ElseIf e.Key = Key.Escape Then
            Dim Posicao = Observacoes_FCI.CaretIndex
            Popup_Intellisense_FCI.IsOpen = False
            Observacoes_FCI.Focus()
            Observacoes_FCI.CaretIndex = Posicao
        Else
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' Inserts on click only when the FCI list has a selection; the body repeats Insere_Texto_FCI.
    ''' </summary>
    Private Sub Popup_Intellisense_FCI_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles Popup_Intellisense_FCI.MouseLeftButtonUp
        If List_Observacao_Substituicao_FCI.SelectedItem IsNot Nothing Then
            Popup_Intellisense_FCI.IsOpen = False

            If List_Observacao_Substituicao_FCI Is Nothing Then Exit Sub

            Dim Codigo = List_Observacao_Substituicao_FCI.SelectedItem.Codigo.ToString()
            Dim posicao = Observacoes_FCI.CaretIndex

            Observacoes_FCI.Text = Observacoes_FCI.Text.Insert(posicao, Codigo)
            Observacoes_FCI.Focus()
            Observacoes_FCI.CaretIndex = posicao + Codigo.Length
        End If
    End Sub
    ''' <summary>
    ''' Opens the FCI popup at the caret when "&lt;" is typed, and lets the character continue to
    ''' the text box.
    ''' </summary>
    Private Sub Observacoes_FCI_PreviewTextInput(sender As Object, e As Input.TextCompositionEventArgs) Handles Observacoes_FCI.PreviewTextInput
        If e.Text = "<" Then
            Exibe_Popup_FCI(Observacoes_FCI.GetRectFromCharacterIndex(Observacoes_FCI.CaretIndex, True))
        End If
    End Sub
#End Region

End Class

' Code-behind for the general e-mail settings panel, which reads and writes values on
' Tela_Pai.Controlador.Linha and calls back into Tela_Pai for new, save and back actions. Typing
' "<" in the Assinatura rich text box records the caret and opens a popup list, and choosing an
' item writes its Codigo at that recorded spot. The image buttons load or clear Imagem_Banco,
' asking first through Dialogo instances whose Dialogo_Concluido handlers make the change.
' Tela_Pai must be set before the image or Configuracao handlers run, since they dereference it.
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Email
Imports S9_Funcoes
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows


Partial Public Class UC_Configuracoes_Email_Geral
    ''' <summary>
    ''' Caret position captured when "&lt;" is typed; Insere_Texto uses it as the insertion point,
    ''' so it must be set before the popup can insert anything.
    ''' </summary>
    Private Property Posicao_Antes As TextPointer
    ''' <summary>
    ''' Owning settings screen; it supplies the controller, the dialog hosts and the B_Novo,
    ''' B_Gravar and B_Voltar buttons used below.
    ''' </summary>
    Public Property Tela_Pai As Tela_Configuracoes_Email
#Region "InteleSense "
    ''' <summary>
    ''' The key is marked handled up front and released only for keys other than Enter, Tab, Space
    ''' and Escape, so arrow keys still move the list selection while the accept keys stop here.
    ''' </summary>
    Private Sub Popup_Intellisense_KeyDown(sender As Object, e As KeyEventArgs) Handles Popup_Intellisense.KeyDown
        e.Handled = True
        If e.Key = Key.Enter OrElse e.Key = Key.Tab OrElse e.Key = Key.Space Then
            Insere_Texto()
        ElseIf e.Key = Key.Escape Then
            ' Escape closes the popup without writing anything and returns focus to the editor.
            Dim range As TextRange
            Dim tp As TextPointer = Me.Assinatura.Document.ContentStart
            Dim tp_sel As TextPointer = Me.Assinatura.CaretPosition
            range = New TextRange(tp, tp_sel)
            Dim pos_atual As Integer = range.Text.Length

            Popup_Intellisense.IsOpen = False
            Assinatura.Focus()
        Else
            e.Handled = False
        End If
    End Sub
    ''' <summary>
    ''' Preview input runs before the character is inserted, so the caret captured here is where the
    ''' user stood when typing "&lt;".
    ''' </summary>
    Private Sub Assinatura_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Assinatura.PreviewTextInput
        If e.Text = "<" Then 'Verificando se o digitado foi o <
            Me.Posicao_Antes = Assinatura.CaretPosition
            ' The rectangle of the character after the caret anchors the popup beside the text
            ' being typed.
            Exibe_Popup(Assinatura.CaretPosition.GetCharacterRect(LogicalDirection.Forward))
        End If
    End Sub
    ''' <summary>
    ''' A click inserts only when the list has a selection, so clicks on empty popup area do
    ''' nothing.
    ''' </summary>
    Private Sub Popup_Intellisense_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles Popup_Intellisense.MouseLeftButtonUp
        If Me.List_Observacao_Substituicao.SelectedItem IsNot Nothing Then
            Insere_Texto()
        End If
    End Sub

#End Region
#Region "Imagem"
    ''' <summary>
    ''' With an image already stored, the user is asked first and Mudar_Foto_Confirmado does the
    ''' load; with none, the file is read directly.
    ''' </summary>
    Private Sub B_Selecionar_Imagem_Click(sender As Object, e As RoutedEventArgs) Handles B_Selecionar_Imagem.Click
        Dim nomeArq As String = "" 'nome do arquivo
        Tela_Pai.DChecker.Forcar_Carregar(True)
        If Not String.IsNullOrEmpty(Tela_Pai.Controlador.Linha.Imagem_Banco) Then 'imagem não vazia
            Dim iDialogo = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover",
                                   "Deseja realmente alterar essa imagem?", {"Sim", "Não"},
                                   {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não",
                                   Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
            AddHandler iDialogo.Dialogo_Concluido, AddressOf Mudar_Foto_Confirmado
        Else
            ' Le_Foto_JPG comes back with nomeArq filled when there is something to report, and
            ' that text is shown in an "Atenção" dialog; on this path the returned image is stored
            ' before that check.
            Tela_Pai.Controlador.Linha.Imagem_Banco = Funcoes.Arquivos_Fotos.Le_Foto_JPG(2000, nomeArq, 1024, 768)
            If nomeArq <> "" Then
                Dim iDialogo = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", nomeArq, Nothing, Nothing, False, "",
                                           Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
                AddHandler iDialogo.Dialogo_Concluido, AddressOf Mostrar_Imagem_Confirmar
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs when the replace-confirmation dialog closes; focus goes back to the select button
    ''' whatever the answer.
    ''' </summary>
    Private Sub Mudar_Foto_Confirmado(iDialogo As Dialogo, e As Dialogo_Concluido_EventArgs)
        Me.B_Selecionar_Imagem.Focus()
        If iDialogo.Botao_Selecionado = "Não" Then Return
        Dim nomeArq As String = ""
        Dim Nova_Imagem As String = Funcoes.Arquivos_Fotos.Le_Foto_JPG(2000, nomeArq, 1024, 768)
        ' Imagem_Banco is replaced only when no message came back and a non-empty image was read,
        ' so an empty result keeps the old image.
        If nomeArq <> "" Then
            Dim Dialogo_Erro = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", nomeArq, Nothing, Nothing, False, "",
                                           Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, False, "", True, False)
            AddHandler Dialogo_Erro.Dialogo_Concluido, AddressOf Mostrar_Imagem_Confirmar
        ElseIf Nova_Imagem <> "" Then
            Tela_Pai.Controlador.Linha.Imagem_Banco = Nova_Imagem
        End If
    End Sub
    ''' <summary>
    ''' Restores focus after the message dialog closes; nothing is stored here.
    ''' </summary>
    Private Sub Mostrar_Imagem_Confirmar(iDialogo As Dialogo, e As Dialogo_Concluido_EventArgs)
        Me.B_Selecionar_Imagem.Focus()
    End Sub

    Private Sub B_Remover_Imagem_Click() Handles B_Remover_Imagem.Click
        ' Whitespace-only counts as no image here, while the select button tests with
        ' IsNullOrEmpty.
        If String.IsNullOrWhiteSpace(Tela_Pai.Controlador.Linha.Imagem_Banco) Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Não existe foto gravada.", Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Remover_Imagem, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            Tela_Pai.DChecker.Forcar_Carregar(True)
            Dim iDialogo = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover",
                       "Deseja realmente remover esta imagem?", {"Sim", "Não"},
                       {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não",
                       Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Remover_Imagem, False, "", True, False)
            iDialogo.Name = "Apagar_Foto_Confirmacao"
            AddHandler iDialogo.Dialogo_Concluido, AddressOf Apagar_Foto_Confirmar
        End If
    End Sub

    ''' <summary>
    ''' Unlike Mudar_Foto_Confirmado, a "Não" answer returns before focus is moved; "Sim" clears the
    ''' stored image to an empty string.
    ''' </summary>
    Private Sub Apagar_Foto_Confirmar(ByVal Dialogo As S9_Funcoes.Dialogo, ByVal e As Dialogo_Concluido_EventArgs)
        If Dialogo.Botao_Selecionado = "Não" Then Return
        Me.B_Selecionar_Imagem.Focus()
        Tela_Pai.Controlador.Linha.Imagem_Banco = ""
    End Sub
#End Region
#Region "Ajuda"
    Private Ajuda_Geral As Ajuda_Geral
    Private Ajuda_Envio_Erros As Ajuda_Envio_Erros
    Private Ajuda_Confirmacao_Leitura As Ajuda_Confirmacao_Leitura

    Private Sub B_Ajuda_Geral_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Geral.MouseUp
        ' A new popup is built only when none exists or the last one is closed, so repeated clicks
        ' do not stack copies; the other two help buttons follow the same rule.
        If Ajuda_Geral Is Nothing OrElse Ajuda_Geral.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Me.Ajuda_Geral = New Ajuda_Geral
            Me.Ajuda_Geral.Mostrar(Me, Me.B_Ajuda_Geral, Nothing)
        End If
    End Sub
    Private Sub B_Ajuda_Envio_Erros_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Envio_Erros.MouseUp
        If Ajuda_Envio_Erros Is Nothing OrElse Ajuda_Envio_Erros.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Me.Ajuda_Envio_Erros = New Ajuda_Envio_Erros
            Me.Ajuda_Envio_Erros.Mostrar(Me, Me.B_Ajuda_Envio_Erros, Nothing)
        End If
    End Sub
    Private Sub B_Ajuda_Confirmacao_Leitura_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Confirmacao_Leitura.MouseUp
        If Ajuda_Confirmacao_Leitura Is Nothing OrElse Ajuda_Confirmacao_Leitura.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Me.Ajuda_Confirmacao_Leitura = New Ajuda_Confirmacao_Leitura
            Me.Ajuda_Confirmacao_Leitura.Mostrar(Me, Me.B_Ajuda_Confirmacao_Leitura, Nothing)
        End If
    End Sub
#End Region
#Region " Configuracao "

    Private Sub Configuracao_GotFocus(sender As Object, e As RoutedEventArgs) Handles Configuracao.GotFocus
        ' Paired with Nome_Configuracao_Depois, set on leaving; together they hold the name before
        ' and after editing.
        Me.Tela_Pai.Controlador.Nome_Configuracao_Antes = Configuracao.Text
    End Sub

    Private Sub Configuracao_LostFocus(sender As Object, e As RoutedEventArgs) Handles Configuracao.LostFocus
        If Configuracao.IsEnabled = False Then Exit Sub
        If String.IsNullOrEmpty(Configuracao.Text) Then Exit Sub

        ' Keyboard.FocusedElement is read here to see which parent button focus is moving to: Novo
        ' and Voltar skip the rename, and Gravar lets it through only when Busca_Nome_Repetido
        ' returns True.
        If TypeOf Keyboard.FocusedElement Is Button Then
            Dim nome = CType(Keyboard.FocusedElement, Button).Name
            Select Case nome
                Case Tela_Pai.B_Novo.Name
                    Exit Sub
                Case Tela_Pai.B_Gravar.Name
                    If Me.Tela_Pai.Controlador.Busca_Nome_Repetido(Configuracao.Text) = False Then Exit Sub
                Case Tela_Pai.B_Voltar.Name
                    Exit Sub
            End Select
        End If
        ' Any other destination, including controls that are not buttons, stores the new name and
        ' hands it to Editar_Configuracao.
        Me.Tela_Pai.Controlador.Nome_Configuracao_Depois = Configuracao.Text
        Me.Tela_Pai.Editar_Configuracao(Configuracao.Text)
    End Sub
    ''' <summary>
    ''' Shortcut keys in the name box are marked handled so the box does not process them: F5 starts
    ''' a new entry, F2 saves and F11 goes back.
    ''' </summary>
    Private Sub Configuracao_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Configuracao.PreviewKeyDown
        Select Case e.Key
            Case Key.F5
                Call Tela_Pai.Novo(True, 0, False)
                e.Handled = True

            Case Key.F2
                e.Handled = True
                ' F2 saves only when Busca_Nome_Repetido returns False, the opposite of the
                ' condition used for the Gravar button in Configuracao_LostFocus.
                If Me.Tela_Pai.Controlador.Busca_Nome_Repetido(Configuracao.Text) = False Then
                    Tela_Pai.B_Gravar.Gravar(False)
                End If

            Case Key.F11
                e.Handled = True
                Tela_Pai.B_Voltar_Click()
        End Select
    End Sub

#End Region
#Region " Funções do InteliSense "

    ''' <summary>
    ''' placementRect is in Assinatura coordinates, which is why Assinatura is set as the placement
    ''' target before the popup opens.
    ''' </summary>
    Private Sub Exibe_Popup(placementRect As Rect)

        Me.Popup_Intellisense.PlacementTarget = Me.Assinatura
        Popup_Intellisense.PlacementRectangle = placementRect
        Me.Popup_Intellisense.IsOpen = True


        Me.List_Observacao_Substituicao.Focus()
        ' Needs at least one item in Lista_Observacao_Substituicao. UpdateLayout generates its
        ' container first. Index 0 is preselected so Enter works at once.
        Me.List_Observacao_Substituicao.UpdateLayout()
        DirectCast(Me.List_Observacao_Substituicao.ItemContainerGenerator.ContainerFromIndex(0), JaltaRioControls.JaltaRioListBoxItem).Focus()
        Keyboard.Focus(Me.List_Observacao_Substituicao.ItemContainerGenerator.ContainerFromIndex(0))
        Me.List_Observacao_Substituicao.SelectedIndex = 0

    End Sub
    ''' <summary>
    ''' The popup is closed first so focus can return to Assinatura at the end.
    ''' </summary>
    Private Sub Insere_Texto()
        Popup_Intellisense.IsOpen = False

        If Me.List_Observacao_Substituicao Is Nothing Then Exit Sub

        ' The selected item's Codigo is the inserted text; it is read late-bound from
        ' SelectedItem.
        Dim item = Me.List_Observacao_Substituicao.SelectedItem.Codigo.ToString()

        Dim range As TextRange
        Dim tp As TextPointer = Me.Assinatura.Document.ContentStart
        Dim tp_sel As TextPointer = Me.Posicao_Antes
        ' The range runs from the document start to Posicao_Antes, so appending to its text places
        ' the code exactly at the remembered caret position.
        range = New TextRange(tp, tp_sel)
        range.Text = range.Text + item

        ' The caret moves to the end of the rewritten range, just after the inserted code.
        Me.Assinatura.CaretPosition = range.[End]
        Me.Assinatura.Focus()
    End Sub

#End Region

End Class

' Backs the message tab of the e-mail and letter sending screen: a rich-text editor, a popup list
' of substitution codes, a help popup and a configuration-name field. Typing "<" records the caret
' position and opens the popup focused on its first item. Return, Tab, Space or a click on an item
' writes that item's Codigo at the recorded spot. The name field loads a saved configuration
' through the search screen or, on losing focus, by exact name, and then locks itself. Edits are
' reported to the parent screen's DChecker.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes.Funcoes
Imports S9_Utilitarios_Dados
Public Class UC_Envio_Email_Impressao_Cartas_Texto
    Public Property Tela_Pai As Tela_Envio_Email_Impressao_Cartas

    ''' <summary>
    ''' True while the search screen is open, so the LostFocus lookup does not run when focus moves
    ''' into it. It is cleared when the search closes or returns a selection.
    ''' </summary>
    Private _Localizando As Boolean = False
    ''' <summary>
    ''' Caret position recorded when "&lt;" is typed. Insere_Texto builds its range from the
    ''' document start up to here.
    ''' </summary>
    Private Property _Posicao_Antes As TextPointer

    Private Sub Texto_Configuracao_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Texto_Configuracao.PreviewTextInput
        ' Only "<" opens the substitution popup. Any other typed text passes through untouched.
        If e.Text <> "<" Then
            Exit Sub
        End If

        ' PreviewTextInput runs before the character reaches the document, so this is the caret
        ' position in front of the "<". The popup is placed at the character rectangle there.
        _Posicao_Antes = Texto_Configuracao.CaretPosition
        Exibe_Popup(Texto_Configuracao.CaretPosition.GetCharacterRect(LogicalDirection.Forward))
    End Sub

    Private Sub Texto_Configuracao_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Texto_Configuracao.TextChanged
        ' Tela_Pai and its DChecker are set from outside, so edits made before they exist are not
        ' reported.
        If Tela_Pai Is Nothing OrElse Tela_Pai.DChecker Is Nothing Then Exit Sub

        Tela_Pai.DChecker.Verifica_Controle_Alterado()
    End Sub

    Private Ajuda_Texto As Ajuda_Texto_Envio_Email_Cartas

    Private Sub B_Ajuda_Texto_Envio_Email_Cartas_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Texto_Envio_Email_Cartas.MouseUp
        ' A new popup is built only when none exists or the last one is closed, so repeated clicks
        ' don't open a second copy.
        If Ajuda_Texto Is Nothing OrElse Ajuda_Texto.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Texto = New Ajuda_Texto_Envio_Email_Cartas
            Ajuda_Texto.Mostrar(Me, B_Ajuda_Texto_Envio_Email_Cartas, Nothing)
        End If
    End Sub

    Private Sub Popup_Intellisense_KeyDown(sender As Object, e As KeyEventArgs) Handles Popup_Intellisense.KeyDown
        ' The event is marked handled up front and reset in the last branch, so only the confirm
        ' and cancel keys are swallowed. Every other key stays unhandled.
        e.Handled = True

        If e.Key = Key.Return OrElse e.Key = Key.Tab OrElse e.Key = Key.Space Then
            Insere_Texto()
        ElseIf e.Key = Key.Escape Then
            ' Escape closes the popup without inserting anything and hands focus back to the
            ' editor.
            Popup_Intellisense.IsOpen = False
            Texto_Configuracao.Focus()
        Else
            e.Handled = False
        End If
    End Sub

    Private Sub Popup_Intellisense_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles Popup_Intellisense.MouseLeftButtonUp
        ' Insertion happens only when Verifica_Se_Clicou_ListBoxItem accepts the click; otherwise
        ' the popup stays open.
        If Verifica_Se_Clicou_ListBoxItem(e) Then
            Insere_Texto()
        End If
    End Sub

    Private Sub Nome_Configuracao_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Nome_Configuracao.Clicou_Lupa
        ' The search screen gets Nome_Configuracao and Ordem in CamposDefault and "Nome da
        ' Configuração" in Excecoes. It opens prefilled with the name field's current text.
        Dim CamposDefault(1) As String
        CamposDefault(0) = "Nome_Configuracao"
        CamposDefault(1) = "Ordem"

        Dim Excecoes(0) As String
        Excecoes(0) = "Nome da Configuração"

        Dim Proximo_Foco As Control
        ' After the search, focus goes to the parent's B_Novo button unless
        ' Seguranca.Habilita_Corporate is set. In that case it goes straight to the message
        ' editor.
        If Not Seguranca.Habilita_Corporate Then
            Proximo_Foco = Tela_Pai.B_Novo
        Else
            Proximo_Foco = Texto_Configuracao
        End If

        Dim Busca As New Tela_Busca_Basicos(Of Configuracoes_Envio_Email_Mala_Direta, Configuracoes_Envio_Email_Mala_Direta)(Tela_Pai.Tela_Raiz,
                                                                                                                             Tela_Pai.Tela_Em_Si,
                                                                                                                             "Configurações de Envio e Impressão - Busca",
                                                                                                                             Proximo_Foco,
                                                                                                                             Nothing,
                                                                                                                             Nome_Configuracao.Text,
                                                                                                                             Nothing,
                                                                                                                             Nothing,
                                                                                                                             CamposDefault,
                                                                                                                             "Nome_Configuracao",
                                                                                                                             Excecoes,
                                                                                                                             Nothing,
                                                                                                                             New Thickness,
                                                                                                                             Nome_Configuracao,
                                                                                                                             False,
                                                                                                                             False,
                                                                                                                             Nothing,
                                                                                                                             Nothing,
                                                                                                                             Estilo_Borda_Fundo_Modulos.Padrao,
                                                                                                                             0,
                                                                                                                             True,
                                                                                                                             True,
                                                                                                                             True,
                                                                                                                             "",
                                                                                                                             Nothing,
                                                                                                                             S9DbContext.Modelo_Base.Principal,
                                                                                                                             Nothing)
        ' The flag is raised before the handlers are attached. Either handler below clears it,
        ' whether the search is closed or an entity is chosen.
        _Localizando = True

        AddHandler Busca.Fechou_Janela, Sub()
                                            _Localizando = False
                                        End Sub

        AddHandler Busca.Selecionou_Entidade, Sub(Entidades_Selecionadas)
                                                  _Localizando = False
                                                  If Entidades_Selecionadas Is Nothing Then Exit Sub
                                                  If Entidades_Selecionadas.Count = 0 Then Exit Sub

                                                  ' Only the first selected configuration is loaded,
                                                  ' by its Ordem. The change checker is started only
                                                  ' after that load.
                                                  Tela_Pai.Controlador.Acha1(Entidades_Selecionadas.First.Ordem, True)
                                                  Tela_Pai.DChecker.Start()

                                                  ' Locks the name once a saved configuration is
                                                  ' loaded; nothing here re-enables it.
                                                  Nome_Configuracao.IsEnabled = False
                                              End Sub
    End Sub

    Private Sub Nome_Configuracao_LostFocus(sender As Object, e As RoutedEventArgs) Handles Nome_Configuracao.LostFocus
        ' Skipped while the search screen holds focus, since its own selection handler does the
        ' loading.
        If _Localizando Then Exit Sub

        If Not String.IsNullOrWhiteSpace(Nome_Configuracao.Text) Then
            ' The checker is paused before the lookup and restarted only when a configuration is
            ' found and loaded.
            Tela_Pai.DChecker.Pausado = True
            Dim Nome As String = Nome_Configuracao.Text
            Dim Ordem As Integer = Tela_Pai.Controlador.Verifica_Configuracao_Envio_Cadastrada(Nome)

            ' Verifica_Configuracao_Envio_Cadastrada returns the Ordem for that name. A result of
            ' 0 or less means no saved configuration, so Acha1 is not called and the field stays
            ' editable.
            If Ordem > 0 AndAlso Tela_Pai.Controlador.Acha1(Ordem, True) Then
                Tela_Pai.DChecker.Start()
                Nome_Configuracao.IsEnabled = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' Anchors the popup at the given rectangle of the editor and puts keyboard focus on the first
    ''' substitution, so the list can be driven by keys at once.
    ''' </summary>
    Private Sub Exibe_Popup(placementRect As Rect)

        Popup_Intellisense.PlacementTarget = Texto_Configuracao
        Popup_Intellisense.PlacementRectangle = placementRect
        Popup_Intellisense.IsOpen = True
        List_Observacao_Substituicao.Focus()
        ' UpdateLayout makes the list generate its item containers now. Without it,
        ' ContainerFromIndex(0) can return Nothing right after the popup opens.
        List_Observacao_Substituicao.UpdateLayout()
        CType(List_Observacao_Substituicao.ItemContainerGenerator.ContainerFromIndex(0), JaltaRioListBoxItem).Focus()
        Keyboard.Focus(List_Observacao_Substituicao.ItemContainerGenerator.ContainerFromIndex(0))
        List_Observacao_Substituicao.SelectedIndex = 0

    End Sub

    Private Sub Insere_Texto()
        Popup_Intellisense.IsOpen = False

        If List_Observacao_Substituicao Is Nothing Then Exit Sub

        ' The range runs from the document start to the position recorded at "<". Its whole text
        ' is rewritten as itself plus the selected item's Codigo, and the caret moves to the range
        ' end, right after the inserted code.
        Dim Texto As New TextRange(Texto_Configuracao.Document.ContentStart, _Posicao_Antes)
        Texto.Text = Texto.Text & List_Observacao_Substituicao.SelectedItem.Codigo.ToString
        Texto_Configuracao.CaretPosition = Texto.End
        Texto_Configuracao.Focus()

    End Sub


End Class

' Holds the small helpers and event handlers of a product and service WPF screen, most of which
' hand work straight to Controlador_Produtos or move keyboard focus. DeleteCurrentProduct turns a
' database trigger off around the row deletion and logs it, then starts the dirty checker again
' and resets the screen as for a new entry. The nested context classes keep state for callbacks
' that run later. The paging contexts subscribe once to the controller's Pesquisa_Concluida event,
' hide the loading spinner, select the first or last result and then unsubscribe.
' RecordLookupHandler looks up a record, warns when none is found and finishes an edit by
' restoring focus and raising Editar_Terminou.
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Partial Public Class Tela_ProdServ
    Inherits UserControl

    Private Sub OnSearchConcluded(sender As Object, e As Pesquisa_ConcluidaEventArgs)
        Despausa_DirtyChecker()
    End Sub

    Private Sub OnEmployeeSaved() Handles Icone_Data_Cadastro.MouseEnter
        Controlador_Produtos.Carrega_Dados_Funcionario_Cadastrou()
    End Sub

    Private Sub RefreshStockQuantities() Handles Icone_Estoque.MouseEnter
        If Controlador_Produtos.Configuracao.MOSTRAR_ESTOQUE_TODAS Then
            ' Runs only when that setting is on, and independently of the branch check below, so
            ' both quantities can be refreshed on one hover.
            Controlador_Produtos.Qtde_Estoque_Todas_Filiais = Classe_ProdServ_Estoque.Quantidade_Em_Estoque(Controlador_Produtos.Linha.Ordem, 0, True)
        End If
        If Controlador_Produtos.Configuracao.MOSTRAR_ESTOQUE_FILIAL Then
            ' The current branch's Ordem is passed with False, where the all-branches query above
            ' passes 0 and True.
            Controlador_Produtos.Qtde_Estoque_Filial_Atual = Classe_ProdServ_Estoque.Quantidade_Em_Estoque(Controlador_Produtos.Linha.Ordem, Ambiente.Filial_Atual.Instancia.Ordem, False)
        End If
    End Sub

    Private Shared Function CastRecentAccess(Recente As Object) As Ultimos_Acessos
        Return CType(Recente, Ultimos_Acessos)
    End Function

    Private Function IsRecentAccessCurrent(Recente As Ultimos_Acessos) As Boolean
        Return Recente.Codigo_Inteiro = _Controlador_Produtos.Linha.Ordem
    End Function

    Private Function IsCurrentRowEntry(Linha_Original As DbEntityEntry) As Boolean
        ' Matches by Equals against the entity object in Linha, while IsCurrentProductEntry
        ' matches by the Ordem value.
        Return Linha_Original.Entity.Equals(Controlador_Produtos.Linha)
    End Function

    Private Shared Function IsModified(F As DbEntityEntry) As Boolean
        Return F.State = EntityState.Modified
    End Function

    Private Function IsSelectedSaleUnit(F As Enum_Combo) As Boolean
        ' Compares the combo code's text with the stored detail value, so the code 3 matches only
        ' the string "3".
        Return F.Codigo.ToString().Equals(Controlador_Produtos.Detalhe_Unidade_Venda.Valor_Detalhe)
    End Function

    Private Function IsCurrentProductEntry(Entrada As DbEntityEntry(Of Prod_Serv)) As Boolean
        Return Entrada.Entity.Ordem = _Controlador_Produtos.Linha.Ordem
    End Function

    Private Shared Function CastRecentAccessEntry(Recente As Object) As Ultimos_Acessos
        Return CType(Recente, Ultimos_Acessos)
    End Function

    Private Function IsRecentAccessCurrentItem(Recente As Ultimos_Acessos) As Boolean
        Return Recente.Codigo_Inteiro = Controlador_Produtos.Linha.Ordem
    End Function

    Private Sub RaiseProductSaved(Dialogo As Dialogo, args As Dialogo_Concluido_EventArgs)
        RaiseEvent Gravou_Prod(Controlador_Produtos.Linha)
    End Sub

    Private Sub FocusLastMovementsBack()
        _Tela_Ultimas_Movimentacoes.B_Voltar.Focus()
    End Sub

    Private Sub FocusNewCodeField()
        _Tela_Altera_Codigo.Novo_Codigo.Focus()
    End Sub

    Private Sub MoveFocusNext()
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub FocusClientOptionsMenu()
        Menu_Opcoes_Clientes.Focus()
    End Sub

    ''' <summary>The documents screen opened from the options menu closed: the focus comes back to that menu.</summary>
    Private Sub Tela_Documentos_Fechou_Tela()
        FocusClientOptionsMenu()
    End Sub

    Private Sub FocusFirstFieldOnOpen()
        Focar_Primeiro_Campo()
    End Sub

    Private Sub FocusFirstFieldOnReset()
        Focar_Primeiro_Campo()
    End Sub

    Private Sub FocusFirstFieldOnCancel()
        Focar_Primeiro_Campo()
    End Sub

    Private Sub FocusFirstFieldOnNew()
        Focar_Primeiro_Campo()
    End Sub

    Private Sub FocusFirstFieldOnDelete()
        Focar_Primeiro_Campo()
    End Sub

    Private Sub FocusFirstFieldOnRefresh()
        Focar_Primeiro_Campo()
    End Sub

    Private Sub DeleteCurrentProduct()
        Try
            ' The trigger is disabled before the row is deleted, and the Finally block turns it
            ' back on whether the deletion succeeds or throws.
            Controlador_Produtos.Executa_Comando("DISABLE TRIGGER tg_Prod_Serv_Invalido ON Prod_Serv")
            ' Code, Ordem and Nome are read before Apagar_Linha so both log entries use the values
            ' from before the row is removed.
            Dim Codigo As String = Controlador_Produtos.Linha.Codigo
            Dim Texto_Log As String = "Ordem:" & Controlador_Produtos.Linha.Ordem & " Código:" & Controlador_Produtos.Linha.Codigo & " Nome:" & Controlador_Produtos.Linha.Nome
            Controlador_Produtos.Apagar_Linha()
            Grava_Log("Apagou registro: " & Codigo, Funcoes_Util_Dados.Tipo_Log.Apagar)
            Dim Sub_Mod As Log.[Enum].Telas = Log.[Enum].Telas.Produtos
            Log.Log.Escrever(Log.[Enum].Modulo.Cadastros, Sub_Mod, Log.[Enum].Acao_BASICO.Apagar, Texto_Log)
            ' The dirty checker restarts only after a successful delete; B_Novo_Click then sets
            ' the screen up as for a new record.
            _DChecker.Start()
            B_Novo_Click()
        Catch ex As Exception
            ' Any failure, including from the trigger command, is shown to the user as a dialog
            ' with the exception message instead of being rethrown.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
        Finally
            Controlador_Produtos.Executa_Comando("ENABLE TRIGGER tg_Prod_Serv_Invalido ON Prod_Serv")
        End Try
    End Sub

    Private Shared Function IsPriceChanged(C As View_Prod_Serv_Altera_Preco) As Boolean
        ' True when the new price differs from the current one, for example Preco 10 with
        ' Novo_Preco 12.
        Return CBool(C.Novo_Preco <> C.Preco)
    End Function

    Private Sub OnSliderMenuSelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Slider_Menu.SelectionChanged
        Slider_Menu_SelectionChanged()
    End Sub

    Private Sub OnNewButtonClick(sender As Object, e As RoutedEventArgs) Handles B_Novo.Click
        B_Novo_Click()
    End Sub

    Private Sub OnBackButtonClick(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        B_Voltar_Click()
    End Sub

    ''' <summary>
    ''' Keeps the slider page and the target control so that a later call can select them through
    ''' SelectSliderUserControl.
    ''' </summary>
    Friend Class SaveState
        Public SelectTarget As Control
        Public SelectControl As UserControl
        Public Screen As Tela_ProdServ

        Public Sub SelectSliderUserControl()
            Screen.Slider_Menu.Seleciona_UserControl(Of UserControl)(SelectControl, SelectTarget)
        End Sub
    End Class

    ''' <summary>
    ''' Acts as a one-shot listener for Pesquisa_Concluida; SearchDoneHandler must be the delegate
    ''' that was subscribed so that SelectFirstSearchResult can detach it.
    ''' </summary>
    Friend Class NextPageContext
        Public SearchDoneHandler As Pesquisa_ConcluidaEventHandler
        Public LoadingSpinner As Espera_Circular
        Public Screen As Tela_ProdServ

        Public Sub OnSearchConcludedFirst(sender As Object, e As Pesquisa_ConcluidaEventArgs)
            Dim Chamada As New UiCallback(AddressOf HideSpinnerAndRelease)
            Chamada.Invoke()
        End Sub

        Public Sub HideSpinnerAndRelease()
            ' SelectFirstSearchResult runs as the callback once the spinner is hidden; the field
            ' is cleared right after the call that starts the hide.
            Modulo_Animacoes.Ocultar_Tela(LoadingSpinner, 300, 0, True, New Animacoes.Opacidade_CallBack(AddressOf SelectFirstSearchResult), False, Nothing)
            LoadingSpinner = Nothing
        End Sub

        Public Sub SelectFirstSearchResult()
            ' On an empty result list nothing is selected, but the handler is still removed below.
            If Screen.Controlador_Produtos.Lista.Count > 0 Then
                Screen.Busca_Lateral.SelectedIndex = 0
                Screen.Busca_Lateral.ScrollIntoView(Screen.Busca_Lateral.SelectedItem)
            End If
            ' Unsubscribing keeps later searches from jumping back to the first item.
            RemoveHandler Screen.Controlador_Produtos.Pesquisa_Concluida, SearchDoneHandler
        End Sub
    End Class

    Friend Class PreviousPageContext
        Public SearchDoneHandler As Pesquisa_ConcluidaEventHandler
        Public LoadingSpinner As Espera_Circular
        Public Screen As Tela_ProdServ

        Public Sub OnSearchConcludedLast(sender As Object, e As Pesquisa_ConcluidaEventArgs)
            Dim Chamada As New UiCallback(AddressOf HideSpinnerAndReleaseLast)
            Chamada.Invoke()
        End Sub

        Public Sub HideSpinnerAndReleaseLast()
            Modulo_Animacoes.Ocultar_Tela(LoadingSpinner, 300, 0, True, New Animacoes.Opacidade_CallBack(AddressOf SelectLastSearchResult), False, Nothing)
            LoadingSpinner = Nothing
        End Sub

        Public Sub SelectLastSearchResult()
            If Screen.Controlador_Produtos.Lista.Count > 0 Then
                ' Selects the last item, for example index 19 when the list holds 20 items.
                Screen.Busca_Lateral.SelectedIndex = Screen.Busca_Lateral.Items.Count - 1
                Screen.Busca_Lateral.ScrollIntoView(Screen.Busca_Lateral.SelectedItem)
            End If
            ' Unsubscribing keeps later searches from jumping back to the last item.
            RemoveHandler Screen.Controlador_Produtos.Pesquisa_Concluida, SearchDoneHandler
        End Sub
    End Class

    ''' <summary>
    ''' Keeps the original click arguments so Menu_Opcoes_Clientes_Click can be called again later
    ''' with the same sender and arguments.
    ''' </summary>
    Friend Class MenuClickContext
        Public ClickArgs As RoutedEventArgs
        Public Screen As Tela_ProdServ

        Public Sub InvokeMenuOptionClick()
            Screen.Menu_Opcoes_Clientes_Click(Screen, ClickArgs)
        End Sub

        Friend Class DocumentsClickContext
            Public Context As DocumentRegistrationScreen
            Public Parent As MenuClickContext
        End Class
    End Class

    Friend Class RecordLookupHandler
        Public Value As Object
        Public IsNew As Boolean
        Public OriginalValue As Object
        Public Screen As Tela_ProdServ

        Public Sub LookupRecordOrNotify()
            If Not Screen.Controlador_Produtos.Acha1(OriginalValue, IsNew) Then
                ' BeginInvoke queues the message on the UI dispatcher, so this method returns
                ' before any dialog appears.
                Screen.Dispatcher.BeginInvoke(New UiCallback(AddressOf ShowRecordNotFound))
            End If
        End Sub

        Public Sub ShowRecordNotFound()
            Dim Texto_Valor As String = Value.ToString()
            ' The dialog is shown only when Value compares equal to "0"; answering OK starts a new
            ' row and puts the focus on the code field.
            If Value = "0" AndAlso Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", Screen.B_Novo, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Normal) = "OK" Then
                Screen.Controlador_Produtos.Nova_Linha(False)
                Screen._UC_Cadastrais.Codigo.Focus()
            End If
        End Sub

        Public Sub ConcludeEditing()
            ' The second argument tells Conclui_Edicao whether the entered value is the same as
            ' the original.
            Screen.Conclui_Edicao(Value, Equals(OriginalValue, Value))
            ' When the row's Ordem is 0, focus goes back through Setar_Foco, and only while the
            ' first slider page is selected; otherwise focus moves on to the next control.
            If Screen.Controlador_Produtos.Linha.Ordem = 0 Then
                If Screen.Slider_Menu.SelectedIndex = 0 Then
                    Screen.Setar_Foco(OriginalValue, False)
                End If
            Else
                Screen.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
            End If
            ' Shows or hides the fields for the row's type, passing True when Tipo equals the code
            ' that Ler_Codigo returns for Servico.
            Screen.Exibe_Oculta_Campos_Tipo(Screen.Controlador_Produtos.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
            Screen._Editando = False
            ' The delegate is copied to a local first so that the null check and the Invoke use
            ' the same handler list.
            Dim Manipulador As Editar_TerminouEventHandler = Screen.Editar_TerminouEvent
            If Manipulador IsNot Nothing Then
                Manipulador.Invoke()
            End If
        End Sub
    End Class

End Class

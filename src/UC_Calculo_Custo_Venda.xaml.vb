' User control that finds its enclosing Tela_Movimento_Entrada on first load, takes that screen's
' cost and sale calculation controller, and binds it as DataContext. Choosing a calculation type
' stores it in the controller and recalculates, showing any returned message in a dialog. Saving
' covers the panel with a spinner while the controller writes. Sorting and focus events inside the
' grid swap the product cell template and toggle the cost totals border. Controlador must not be
' read before Loaded, since it reaches the controller through _Tela_Pai.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRioControls
Imports JaltaRio_Funcoes


Public Class UC_Calculo_Custo_Venda

#Region "Propriedades"

    ''' <summary>
    ''' Assigned only in the Loaded handler; until then Controlador would fail on a Nothing
    ''' reference.
    ''' </summary>
    Private _Tela_Pai As Tela_Movimento_Entrada

    Private _loaded As Boolean

    Private WithEvents _Controlador As Classe_Tela_Calculo_Custo_Venda_Entrada
    Private ReadOnly Property Controlador As Classe_Tela_Calculo_Custo_Venda_Entrada
        Get
            ' The controller is fetched once from the parent screen and cached, so later changes
            ' on the parent are not picked up.
            If _Controlador Is Nothing Then
                _Controlador = _Tela_Pai.Controlador_Movimento.Controlador_Custo_Venda
            End If
            Return _Controlador
        End Get
    End Property

#End Region


#Region "Funçoes e Subs"

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0)
    End Sub

    Private Sub UC_Calculo_Custo_Venda_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the control re-enters the visual tree; the flag limits the
        ' parent lookup and the DataContext assignment to the first time.
        If _loaded Then Exit Sub
        _loaded = True

        _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Movimento_Entrada)(Me)

        DataContext = Controlador
    End Sub


    Private Sub Parametros_Calculo_De_Custo_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Parametros_Calculo_De_Custo.SelectionChanged

        If Parametros_Calculo_De_Custo.SelectedItem IsNot Nothing Then
            Dim novo_tipo = CInt(Parametros_Calculo_De_Custo.SelectedValue)
            ' Recalculates only when the type really changes, so a selection event that carries
            ' the type already stored in the controller does not run the calculation twice.
            If novo_tipo <> Controlador.Tipo_Calculo_Selecionado Then
                Controlador.Tipo_Calculo_Selecionado = novo_tipo
                Calcular_Lista()
            End If
        End If

    End Sub

    Private Async Sub Calcular_Lista()

        ' The controller returns a message string; Nothing or empty means there is nothing to
        ' show.
        Dim validado As String = Controlador.Calcular_Lista


        If Not String.IsNullOrEmpty(validado) Then
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", validado, , , , , Tamanhos_Dialogo_Modal.Grande)
        End If


    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao


        Dim Espera As New S9_Funcoes.Espera_Circular_Pequena
        ' The spinner is shown before saving and hidden in Finally, so it disappears on failure
        ' too.
        Modulo_Animacoes.Exibir_Tela(Espera, Me.Tela_Raiz, Me.Tela_Em_Si, True)

        Try
            'Gravar
            Controlador.Gravar_Dados()

        Catch ex As Exception

            ' Errors are reported in a dialog instead of being rethrown.
            Dialogo.Exibir(Me._Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , Tamanhos_Dialogo_Modal.Grande)

        Finally
            Modulo_Animacoes.Ocultar_Tela(Espera)
        End Try


    End Sub

    Private Sub Lista_Alterou_Ordenacao(coluna As Object, e As Alterou_OrdenacaoEventArgs) Handles Lista_Calc_Custo_Venda.Alterou_Ordenacao

        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim Coluna_Aux As JaltaRioDataGridColuna_Template = e.Coluna

            ' Only for the Produto column: sorting by Codigo shows the code-highlight template,
            ' and any other sort path shows the name-highlight one.
            If e.Coluna.Header = "Produto" Then

                If e.SortMemberPath = "Codigo" Then
                    Coluna_Aux.CellTemplate = FindResource("Template_Cliente_Destaque_Codigo")
                Else
                    Coluna_Aux.CellTemplate = FindResource("Template_Cliente_Destaque_Nome")
                End If


            End If
        End If

    End Sub

#End Region

    Private _ajudaPopup As Ajuda_Calc_Custo_Venda


    Private Sub B_Ajuda_Calc_Custo_Venda_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Calc_Custo_Venda.MouseUp

        ' A new popup is created only if none exists or the last one is closed, so clicking while
        ' it is open does nothing.
        If _ajudaPopup Is Nothing OrElse _ajudaPopup.Situacao = JaltaRioPopup_Situacao.Fechada Then

            _ajudaPopup = New Ajuda_Calc_Custo_Venda

            _ajudaPopup.Mostrar(Me, Me.B_Ajuda_Calc_Custo_Venda)
        End If

    End Sub


    Private Sub UC_Calculo_Preco_Venda_Completo_Tabela_Loaded() Handles Me.Loaded

        'O handle nao funcionou no componente de baixo para o datagrid. Sei lá pq
        Lista_Calc_Custo_Venda.RemoveHandler(UIElement.GotFocusEvent, New RoutedEventHandler(AddressOf DataGrid_SelectedCellsChanged))
        ' This Loaded handler has no _loaded guard, so removing the handler first keeps a single
        ' registration across repeated loads; GotFocus bubbles up from the grid's cells.
        Lista_Calc_Custo_Venda.AddHandler(UIElement.GotFocusEvent, New RoutedEventHandler(AddressOf DataGrid_SelectedCellsChanged))


    End Sub

    Private Sub DataGrid_SelectedCellsChanged(sender As Object, e As RoutedEventArgs)

        'pra nao dar erro nas bordas quando desce as setas no teclado
        'Ex: nas colunas ultimate ou markup os valores menores que 0 vai dar erro
        ' as bordas vao sumir - efeito proposital

        Borda_Somas_Custo.Visibility = Windows.Visibility.Collapsed

        If e.OriginalSource Is Nothing Then Exit Sub

        ' Focus coming from elements that are not grid cells leaves the border hidden.
        Dim c = TryCast(e.OriginalSource, JaltaRioDataGridCell)
        If c IsNot Nothing Then

            Dim col = TryCast(c.Column, JaltarioDataGridColumn)
            If col IsNot Nothing Then

                Select Case col.Tag
                    Case "Custo_Calculado" : Borda_Somas_Custo.Visibility = Windows.Visibility.Visible

                End Select


            End If
        End If

    End Sub

End Class

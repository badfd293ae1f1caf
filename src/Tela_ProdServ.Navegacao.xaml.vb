' Handles navigation on the product and service screen: paging and selection in the side search
' list, keyboard shortcuts, photo changes and switching tabs in the slider menu. For paging, a
' wait spinner is shown and a one-shot handler is attached to
' Controlador_Produtos.Pesquisa_Concluida before the page is requested; that handler then detaches
' itself and passes the result to a context object. Changing tabs forces DChecker to load, loads
' the tab's content, reads the tab into DChecker, and attaches Despausa_DirtyChecker to the
' completion of the tab's sub-controller search. Controlador_Produtos, DChecker and
' _Fotos_Carregadas are shared by these handlers.
#Region "Imports"

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados

#End Region

Partial Public Class Tela_ProdServ
    Inherits System.Windows.Controls.UserControl

#Region " Campos "
#Region " Boolean "

#End Region
#Region " DChecker "

#End Region
#Region " User Controls "

#End Region
#Region " Controles "

#End Region

#End Region
    ''' <summary>
    ''' Shows the recalculation warning in the price calculation control while the values checker
    ''' reports changes, and collapses it once the checker reports no changes.
    ''' </summary>
    Private Sub _DChecker_Valores_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker_Valores.DirtyChanged

        If e.Dirty = True Then
            _UC_Calculo_Preco.Aviso_Recalculo.Visibility = Windows.Visibility.Visible
        Else
            _UC_Calculo_Preco.Aviso_Recalculo.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub
    ''' <summary>
    ''' Reaching the forward end of the side list loads the next page. Nothing happens when the
    ''' current page is already the last one.
    ''' </summary>
    Private Sub Busca_Lateral_Atingiu_Limite_Avancando() Handles Busca_Lateral.Atingiu_Limite_Avancando

        If Controlador_Produtos.Ultima_Pagina Then

            Exit Sub

        End If

        Dim Continuar As New S9_Funcoes.Espera_Circular

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Continuar, Tela_Raiz, Tela_Em_Si)

        ' The handler variable is declared before the lambda is assigned, so the lambda can name
        ' itself in RemoveHandler and run only once.
        Dim Continua As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventHandler

        Continua = Sub(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs)

                       RemoveHandler Controlador_Produtos.Pesquisa_Concluida, Continua
                       ' The page arrived: the wait goes and the first product of the page is selected.
                       Dim Contexto As New NextPageContext With {.Screen = Me, .LoadingSpinner = Continuar, .SearchDoneHandler = Continua}
                       Contexto.OnSearchConcludedFirst(sender, e)
                   End Sub

        ' The handler is attached before Proxima_Pagina is called, so a completion raised during
        ' that call is still caught.
        AddHandler Controlador_Produtos.Pesquisa_Concluida, Continua
        Controlador_Produtos.Proxima_Pagina()

    End Sub
    ''' <summary>
    ''' _DChecker_Valores is started only after Calcular has run, so the warning toggled in
    ''' _DChecker_Valores_DirtyChanged follows edits made after this calculation.
    ''' </summary>
    Private Sub B_Calcular_Click(sender As Object, e As RoutedEventArgs) Handles B_Calcular.Click
        Controlador_Produtos.Controlador_Custo.Calcular()
        _DChecker_Valores.Start()
    End Sub
    ''' <summary>
    ''' Mirrors the forward case. Page 1 has no previous page, so the method returns there without
    ''' showing a spinner.
    ''' </summary>
    Private Sub Busca_Lateral_Atingiu_Limite_Voltando() Handles Busca_Lateral.Atingiu_Limite_Voltando

        If Controlador_Produtos.Pagina_Atual = 1 Then

            Exit Sub

        End If

        Dim Continuar As New S9_Funcoes.Espera_Circular

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Continuar, Tela_Raiz, Tela_Em_Si)

        Dim Continua As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventHandler

        Continua = Sub(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs)

                       RemoveHandler Controlador_Produtos.Pesquisa_Concluida, Continua
                       ' The page arrived: the wait goes and the last product of the page is selected.
                       Dim Contexto As New PreviousPageContext With {.Screen = Me, .LoadingSpinner = Continuar, .SearchDoneHandler = Continua}
                       Contexto.OnSearchConcludedLast(sender, e)
                   End Sub

        ' Subscribing before Pagina_Anterior has the same reason as in the forward case.
        AddHandler Controlador_Produtos.Pesquisa_Concluida, Continua
        Controlador_Produtos.Pagina_Anterior()

    End Sub
    ''' <summary>
    ''' The event arguments are passed ByRef, and the list reads Cancelar_Mover back to decide
    ''' whether the move goes ahead.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As JaltaRioControls.Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover

        If _Editando = True Then

            e.Cancelar_Mover = True

        End If

        ' The move is allowed only when Confirma_Cancelar_Alteracoes returns True.
        e.Cancelar_Mover = Not Confirma_Cancelar_Alteracoes()

    End Sub
    ''' <summary>
    ''' The guards run in order: no selection (index -1), unsaved changes the user keeps, then a
    ''' selection whose Ordem matches the record already loaded. Only after all three does the
    ''' selected record open for editing.
    ''' </summary>
    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged

        If Busca_Lateral.SelectedIndex = -1 Then

            Exit Sub

        ElseIf Confirma_Cancelar_Alteracoes() = False Then

            Exit Sub

        ElseIf Controlador_Produtos.Linha.Ordem = CType(CType(Busca_Lateral.SelectedItem, Prod_Serv_Busca), Prod_Serv).Ordem Then

            Exit Sub

        End If

        Editar(CType(CType(Busca_Lateral.SelectedItem, Prod_Serv_Busca), Prod_Serv).Ordem, False, CType(CType(Busca_Lateral.SelectedItem, Prod_Serv_Busca), Prod_Serv).Ordem, True)

        ' RemovedItems is empty when nothing was selected before, so focus is set only on the
        ' first selection.
        If e.RemovedItems.Count = 0 Then

            Setar_Foco(CType(CType(Busca_Lateral.SelectedItem, Prod_Serv_Busca), Prod_Serv).Ordem, False)

        End If

    End Sub
    ''' <summary>
    ''' Handled is set first, and only the Case Else branch clears it. The listed keys therefore
    ''' stay consumed even when their action is disabled and Exit Sub is taken. With Ctrl held,
    ''' every key stays handled.
    ''' </summary>
    Private Sub Tela_ProdServ_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        If JaltaRio_Funcoes.Teclado.IsKeyDown(Windows.Input.Keyboard.PrimaryDevice, JaltaRio_Funcoes.Teclado.Teclas_Sistema.Ctrl) = True Then

            Select Case e.Key

                Case Key.P

                    If _UC_Cadastrais.Codigo.IsEnabled Then

                        _UC_Cadastrais.Codigo_Clicou_Proximo_Codigo()

                    Else

                        Exit Sub

                    End If

            End Select

        Else

            Select Case e.Key

                Case Key.F1

                    S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

                Case Key.F2

                    If B_Gravar.IsEnabled Then

                        ' Focus moves to the button before saving, so a field whose binding
                        ' updates on LostFocus pushes its value first.
                        B_Gravar.Focus()
                        B_Gravar.Gravar()

                    Else

                        Exit Sub

                    End If

                Case Key.F5

                    If B_Novo.IsEnabled AndAlso B_Novo.IsVisible Then

                        B_Novo_Click()

                    Else

                        Exit Sub

                    End If

                Case Key.F11

                    If B_Voltar.IsEnabled AndAlso Tela_Pai IsNot Nothing Then

                        B_Voltar_Click()

                    Else

                        Exit Sub

                    End If

                Case Key.Escape

                    If Botoes_Controle_Tela.IsEnabled Then

                        Botoes_Controle_Tela.Fechar()

                    Else

                        Exit Sub

                    End If

                Case Else

                    e.Handled = False

            End Select

        End If


    End Sub
    ''' <summary>
    ''' Index 0 is the main image and 1 to 4 are the alternative images. Any other index is ignored.
    ''' </summary>
    Private Sub _UC_Fotos_Definiu_Foto(Indice As Integer) Handles _UC_Fotos.Definiu_Foto

        Select Case Indice

            Case 0

                DChecker.Ler_Imagem(_UC_Fotos.Imagem_Principal, True)

            Case 1

                DChecker.Ler_Imagem(_UC_Fotos.Imagem_Alternativa1, True)

            Case 2

                DChecker.Ler_Imagem(_UC_Fotos.Imagem_Alternativa2, True)

            Case 3

                DChecker.Ler_Imagem(_UC_Fotos.Imagem_Alternativa3, True)

            Case 4

                DChecker.Ler_Imagem(_UC_Fotos.Imagem_Alternativa4, True)

        End Select

    End Sub
    Private Sub Slider_Menu_SelectionChanged()

        ' Nothing runs until the product controller exists.
        If Controlador_Produtos Is Nothing Then Exit Sub

        DChecker.Forcar_Carregar(True)

        If Slider_Menu.SelectedItem IsNot Nothing Then

            If Slider_Menu.SelectedItem.UserControl.GetType Is GetType(ProductPhotosControl) Then

                ' Over the internet, photos are not loaded and _Fotos_Carregadas stays False, so
                ' the check runs again on the next visit to the tab.
                If S9_Ambiente.Ambiente.Sistema.Instancia.Rodando_Via_Internet = True Then Exit Sub


                ' Photos load only on the first visit. The flag is set even when
                ' Carregar_Conteudo_Abas returns False, so that load is not attempted again.
                If _Fotos_Carregadas Then Exit Sub

                If Controlador_Produtos.Carregar_Conteudo_Abas(_UC_Fotos.Name) = True Then

                    Carrega_Foto(0)
                    Carrega_Foto(1)
                    Carrega_Foto(2)
                    Carrega_Foto(3)
                    Carrega_Foto(4)

                    DChecker.Ler_Container(Slider_Menu.SelectedItem.UserControl, True, False)

                End If

                _Fotos_Carregadas = True

            Else

                If Controlador_Produtos.Carregar_Conteudo_Abas(CStr(Slider_Menu.SelectedItem.UserControl.Name)) = True Then

                    DChecker.Ler_Container(Slider_Menu.SelectedItem.UserControl, True, False)

                End If


            End If

        Else

            If Controlador_Produtos.Carregar_Conteudo_Abas(_UC_Cadastrais.Name) = True Then

                DChecker.Ler_Container(_UC_Cadastrais, True, False)

            End If
        End If

        ' The post-its are removed for any selected tab other than FractionalStockScreen. They are
        ' placed only when no tab or that tab is selected and the record's Ordem is nonzero.
        If Slider_Menu.SelectedItem IsNot Nothing AndAlso Slider_Menu.SelectedItem.UserControl.GetType IsNot GetType(FractionalStockScreen) Then
            Retira_PostIt_Dt_Cadastro()
            Retira_PostIt_Estoque()
        ElseIf Controlador_Produtos.Linha.Ordem <> 0 Then
            Coloca_PostIt_Dt_Cadastro()
            Coloca_PostIt_Estoque()

        End If

        If Slider_Menu.SelectedItem Is Nothing Then Exit Sub

        Select Case Slider_Menu.SelectedItem.UserControl.GetType

            Case GetType(ProductPromotionsView)

                ' The sub-controller may not exist yet, and in that case no handler is attached.
                If Controlador_Produtos.Controlador_Promocional Is Nothing Then Exit Sub

                ' Removing before adding keeps a single subscription when the same tab is selected
                ' again. Removing a handler that was never added does nothing.
                RemoveHandler Controlador_Produtos.Controlador_Promocional.Pesquisa_Concluida, _Despausa_DirtyChecker
                AddHandler Controlador_Produtos.Controlador_Promocional.Pesquisa_Concluida, _Despausa_DirtyChecker

            Case GetType(ProductFractionView)

                If Controlador_Produtos.Controlador_Fracionamento Is Nothing Then Exit Sub

                RemoveHandler Controlador_Produtos.Controlador_Fracionamento.Pesquisa_Concluida, _Despausa_DirtyChecker
                AddHandler Controlador_Produtos.Controlador_Fracionamento.Pesquisa_Concluida, _Despausa_DirtyChecker

            Case GetType(ProdServSimilaresControl)

                If Controlador_Produtos.Controlador_Similares Is Nothing Then Exit Sub

                RemoveHandler Controlador_Produtos.Controlador_Similares.Pesquisa_Concluida, _Despausa_DirtyChecker
                AddHandler Controlador_Produtos.Controlador_Similares.Pesquisa_Concluida, _Despausa_DirtyChecker

            Case GetType(MinIdealStockControl)

                Dim Objeto_User_Control As MinIdealStockControl

                Objeto_User_Control = CType(CType(Slider_Menu.SelectedItem, JaltaRioControls.JaltaRioSliderItem).UserControl, MinIdealStockControl)

                Dim Possui_Estoque_Inicializado As Boolean

                Possui_Estoque_Inicializado = False

                ' Only the product type checks whether stock is initialized. Every other type
                ' counts as initialized, so its post-it stays hidden.
                If Controlador_Produtos.Linha.Tipo = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Prod_Serv.Produto) Then

                    Possui_Estoque_Inicializado = S9_Classes.Classe_ProdServ_Estoque.Estoque_Inicializado(Controlador_Produtos.Linha.Ordem)


                Else

                    Possui_Estoque_Inicializado = True

                End If

                ' Exibe o postit para inicializar o estoque
                JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(Objeto_User_Control.PostIT_Estoque, Not Possui_Estoque_Inicializado, Windows.Visibility.Collapsed, Nothing)

                ' The content grid stays disabled until stock is initialized, and the post-it
                ' shown above is the only visible cue.
                Objeto_User_Control.Grid_Conteudo.IsEnabled = Possui_Estoque_Inicializado

            Case GetType(ProdServFiscalPanel)

                ' This tab also loads its content and reads it into DChecker here, after the
                ' handler is attached.
                RemoveHandler Controlador_Produtos.Controlador_Nat_Rec.Pesquisa_Concluida, _Despausa_DirtyChecker
                AddHandler Controlador_Produtos.Controlador_Nat_Rec.Pesquisa_Concluida, _Despausa_DirtyChecker

                Controlador_Produtos.Carregar_Conteudo_Abas(CStr(Slider_Menu.SelectedItem.UserControl.Name))

                DChecker.Ler_Container(Slider_Menu.SelectedItem.UserControl, True, False)

        End Select


    End Sub
    ''' <summary>
    ''' Resumes the dirty checker; the tab switch attaches it to sub-controller search completions.
    ''' </summary>
    Private Sub Despausa_DirtyChecker()
        DChecker.Pausado = False

    End Sub
    ''' <summary>
    ''' Reads the currently selected tab into DChecker before unpausing it, so the freshly searched
    ''' values become what later edits are compared against.
    ''' </summary>
    Private Sub Controlador_Produtos_Controlador_Promocional_Pesquisa_Concluida()

        DChecker.Ler_Container(Slider_Menu.SelectedItem.UserControl, True, False)
        DChecker.Pausado = False

    End Sub
End Class

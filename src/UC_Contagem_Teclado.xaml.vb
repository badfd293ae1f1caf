' Keyboard and barcode-reader entry panel for a stock count. Every action goes through the parent
' screen's Controlador_Contagem.Controlador_Contagem_Produtos, which holds the current product,
' lot, series and the read/error lists. A code typed in Busca_Produto is looked up on Enter, Tab
' or arrow-up. Grade and edition products must be resolved in a detail popup before
' Carrega_Qtde_Teclado validates and hands the quantity to the controller. A successful entry
' resets the entry fields and refreshes the read and error lists; lot search, help and count-file
' loading feed the same controller.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Threading
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class UC_Contagem_Teclado

    ''' <summary>
    ''' Must be assigned before any handler runs, since every handler dereferences it and its
    ''' Controlador_Contagem without a check.
    ''' </summary>
    Public Property Tela_Pai As Tela_Contagem_Estoque
    ''' <summary>
    ''' Held WithEvents so the popup's selection event reaches the handler below; each call to
    ''' Chama_Tela_Detalhe_Grade replaces the reference with a new popup.
    ''' </summary>
    Private WithEvents _Tela_Detalhe_Grade As Tela_Busca_Produtos_Grade
    Private WithEvents _Tela_Detalhe_Edicao As Tela_Busca_Produtos_Edicao
    Private _Espera_Circular_Arquivo As Espera_Circular
    ''' <summary>
    ''' Held WithEvents so its Adiciona_Filtro and Selecionou_Entidade events reach the handlers
    ''' below; it is recreated on every lot-lookup click.
    ''' </summary>
    Private WithEvents _Tela_Pesquisa_Lote As Tela_Busca_Basicos(Of View_Prod_Serv_Lotes, View_Prod_Serv_Lotes)
    ''' <summary>
    ''' Filter panel handed to the lot search; Adiciona_Filtro reads its checkbox, so it is created
    ''' in Lote_Clicou_Lupa before the search opens.
    ''' </summary>
    Private _UC_Filtro_Busca As UC_Detalhe_Prod_Serv_Lote_Filtro_Busca

    ''' <summary>
    ''' Also called directly, with no arguments, from the keyboard handler when Enter should commit
    ''' the entry.
    ''' </summary>
    Private Sub B_Ok_Click() Handles B_Ok.Click
        Carrega_Qtde_Teclado()
    End Sub

    ''' <summary>
    ''' Arrow-up opens the detail popup: grade products get the size and colour popup only when a
    ''' message is flagged, while edition products always get the edition popup.
    ''' </summary>
    Private Sub Produto_Teclado_Seta_Cima() Handles Busca_Produto.Seta_Cima
        If String.IsNullOrEmpty(Busca_Produto.Text) Then Exit Sub

        ' Every "*" is stripped, not only the leading one, so "*123" is looked up as "123".
        Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Acha_Produto(Busca_Produto.Text.Replace("*", ""))

        If Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Produto_Atual.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Grade) Then
            If Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Mostra_Msg_Grade Then
                Busca_Produto.Mensagem_Erro =
                        "Produto com grade. Pressione seta para cima no campo código para selecionar tamanho e cor."
            ElseIf Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Mostra_Msg_Edicao Then
                Busca_Produto.Mensagem_Erro =
                        "Produto com edição. Pressione seta para cima no campo código para selecionar a edição."
            End If

            ' The field's message is not cleared in this handler, so one left over from an earlier
            ' lookup also opens the grade popup.
            If Busca_Produto.Mensagem_Erro <> String.Empty Then
                Chama_Tela_Detalhe_Grade()
            End If
        ElseIf Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Produto_Atual.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Edicao) Then
            Chama_Tela_Detalhe_Edicao()
        End If
    End Sub

    ''' <summary>
    ''' Enter and Tab are marked handled up front so their default behaviour is suppressed; every
    ''' branch not acted on here sets Handled back to False so other keys still reach the fields.
    ''' </summary>
    Private Sub Produto_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles Busca_Produto.PreviewKeyDown, _
                                                                                            Qtde.PreviewKeyDown
        e.Handled = True

        Select Case e.Key
            Case Key.Enter, Key.Tab
                If CType(e.OriginalSource, JaltaRioTextBox).Name = Busca_Produto.Name Then
                    ' A leading "*" re-enables Qtde when it was disabled by the reader mode, e.g.
                    ' "*789" lets the user type a quantity for that item.
                    If Qtde.IsEnabled = False And Left(Busca_Produto.Text, 1).Contains("*") Then
                        Qtde.IsEnabled = True
                    End If

                    Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Acha_Produto(Busca_Produto.Text.Replace("*", ""))
                    ' Clears the previous error before the grade and edition flags are checked
                    ' again.
                    Busca_Produto.Mensagem_Erro = ""
                    If Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Mostra_Msg_Grade Then
                        Busca_Produto.Mensagem_Erro = "Produto com grade. Pressione seta para cima no campo código para selecionar tamanho e cor."
                        ' The key goes back to default handling and the quantity step is skipped
                        ' until a grade or edition is picked with arrow-up.
                        e.Handled = False
                        Exit Sub

                    ElseIf Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Mostra_Msg_Edicao Then
                        Busca_Produto.Mensagem_Erro = "Produto com edição. Pressione seta para cima no campo código para selecionar a edição."
                        e.Handled = False
                        Exit Sub
                    End If


                    ' With Qtde enabled, Enter moves there to type the amount; when it is
                    ' disabled, the entry is committed at once with whatever Qtde holds, which
                    ' every successful commit resets to 1.
                    If e.Key = Key.Enter Then
                        If Qtde.IsEnabled Then
                            Qtde.Focus()
                        Else
                            B_Ok_Click()
                        End If
                    ElseIf e.Key = Key.Tab Then
                        ' Tab is moved manually because Handled was set to True above.
                        Busca_Produto.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                    End If
                ElseIf CType(e.OriginalSource, JaltaRioTextBoxNumerico).Name = Qtde.Name Then
                    If e.Key = Key.Enter Then
                        B_Ok_Click()
                    Else
                        e.Handled = False
                    End If
                Else
                    e.Handled = False
                End If
            Case Else
                e.Handled = False

        End Select
    End Sub

    ''' <summary>
    ''' Opens the generic product search, limited to the product type of the current count, and
    ''' looks up the chosen product's code.
    ''' </summary>
    Private Sub Buscar_Produto_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Busca_Produto.Clicou_Lupa
        Dim Tela_Selecao As New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, _
                                                    Classe_ProdServ, Tela_ProdServ)("Produtos - Busca", _
            New String() {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"}, _
            "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", _
            New Tela_ProdServ_Busca_Filtro, UserControl_Filtro_Simples:=New UC_ProdServ_Filtro_Texto_Adicional, _
            Ultimos_Acessados_Titulo:="Últimos Acessados", Controlador:=New Classe_ProdServ(With_Colecoes:=False, _
            With_Informacoes_Complementares:=False))

        With Tela_Selecao.Controlador.Controlador_Filtro
            ' Old filter values are cleared and all type flags set to False, so only the count's
            ' own type is switched back on below; a type matching none of the five cases leaves
            ' all flags False.
            .Limpar_Propriedades()

            .Tipo_Edicao = False
            .Tipo_Lote = False
            .Tipo_Servico = False
            .Tipo_Serie = False
            .Tipo_Normal = False
            .Tipo_Grade = False

            ' Tipo_Produtos holds the stored code string, which Ler_Item converts back to the
            ' enumerator.
            Select Case Ex_Enumeradores.Ler_Item(Of Enumerador.Tipos_Prod_Serv, String)(Tela_Pai.Controlador_Contagem.Linha.Tipo_Produtos)
                Case Enumerador.Tipos_Prod_Serv.Grade : .Tipo_Grade = True
                Case Enumerador.Tipos_Prod_Serv.Lote : .Tipo_Lote = True
                Case Enumerador.Tipos_Prod_Serv.Normal : .Tipo_Normal = True
                Case Enumerador.Tipos_Prod_Serv.Edicao : .Tipo_Edicao = True
                Case Enumerador.Tipos_Prod_Serv.Serie : .Tipo_Serie = True
            End Select
        End With

        Tela_Selecao.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Busca_Produto, Busca_Produto.Text, New Thickness(30, 25, 30, 25), Busca_Produto)
        ' The handler is attached after the search opens; a cancelled search leaves the current
        ' product unchanged.
        AddHandler Tela_Selecao.Terminou_Pesquisa, _
         Sub(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv_Busca)
             If Cancelado Then Exit Sub

             Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Acha_Produto(Entidade_Selecionada.Codigo)
         End Sub

    End Sub

    Private Sub B_Ler_Arquivo_Contagem_Click(sender As Object, e As RoutedEventArgs) Handles B_Ler_Arquivo_Contagem.Click
        ' Loading a count file is allowed only for Normal and Grade counts; other types get a
        ' warning and focus returns to the button.
        Dim itens_validados() As String = {Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Normal), _
                                           Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Grade)}

        If itens_validados.Contains(Tela_Pai.Controlador_Contagem.Linha.Tipo_Produtos) = False Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "A opção 'Ler arquivo de contagem' funciona apenas para contagem de produtos do tipo Normal e Grade.", , , , , Tamanhos_Dialogo_Modal.Media, , B_Ler_Arquivo_Contagem)
            Exit Sub
        End If

        Carrega_Arquivo_Contagem()
    End Sub
    ''' <summary>
    ''' Kept so repeated clicks do not stack popups: a new help popup is created only when none
    ''' exists or the last one was closed.
    ''' </summary>
    Private _ajudaTecladoLeitor As Ajuda_Teclado_Leitor_Contagem

    Private Sub B_Ajuda_Teclado_Leitor_Contagem_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Teclado_Leitor_Contagem.MouseUp
        If _ajudaTecladoLeitor Is Nothing OrElse _ajudaTecladoLeitor.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _ajudaTecladoLeitor = New Ajuda_Teclado_Leitor_Contagem()
            _ajudaTecladoLeitor.Mostrar(Me, B_Ajuda_Teclado_Leitor_Contagem)
        End If
    End Sub

    Private Sub _Tela_Detalhe_Grade_Selecionou_Entidade(Entidade_Selecionada As View_Prod_Serv_Grade) Handles _Tela_Detalhe_Grade.Selecionou_Grade
        ' The grade picked in the popup is stored on the controller, where later lookups and
        ' commits read it.
        Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Prod_Serv_Grade = Entidade_Selecionada
    End Sub

    Private Sub _Tela_Detalhe_Edicao_Selecionou_Entidade(Entidade_Selecionada As View_Prod_Serv_Edicao) Handles _Tela_Detalhe_Edicao.Selecionou_Edicao
        Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Prod_Serv_Edicao = Entidade_Selecionada
    End Sub

    ''' <summary>
    ''' Builds four read-only, sortable columns (lot, manufacture date, validity, quantity) and
    ''' opens a lot search for the current product.
    ''' </summary>
    Private Sub Lote_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Lote.Clicou_Lupa

        ' Read once at click time; the filter lambda and the quantity column's decimal places both
        ' use this snapshot.
        Dim ProdutoAtual As View_Prod_Serv_Resumido_Saida = Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Produto_Atual

        Dim dg As New JaltaRioDataGridColuna_Texto

        dg.IsReadOnly = True
        dg.Header = "Lote"
        dg.Width = New DataGridLength(120, DataGridLengthUnitType.Star)
        dg.Binding = New Binding("Lote")
        dg.ClipboardContentBinding = New Binding("Lote")
        dg.CanUserSort = True
        dg.SortMemberPath = "Lote"
        Dim dg_Fabricacao As New JaltaRioDataGridColuna_DataHora
        dg_Fabricacao.IsReadOnly = True
        dg_Fabricacao.Header = "Fabricação"
        dg_Fabricacao.MinWidth = 120
        dg_Fabricacao.Binding = New Binding("Data_Fabricacao")
        dg_Fabricacao.ClipboardContentBinding = New Binding("Data_Fabricacao")
        dg_Fabricacao.CanUserSort = True
        dg_Fabricacao.SortMemberPath = "Data_Fabricacao"
        Dim dg_Validade As New JaltaRioDataGridColuna_DataHora
        dg_Validade.IsReadOnly = True
        dg_Validade.Header = "Validade"
        dg_Validade.MinWidth = 120
        dg_Validade.Binding = New Binding("Data_Validade")
        dg_Validade.ClipboardContentBinding = New Binding("Data_Validade")
        dg_Validade.CanUserSort = True
        dg_Validade.SortMemberPath = "Data_Validade"
        Dim dgi As New JaltaRioDataGridColuna_Numerica
        dgi.IsReadOnly = True
        dgi.Header = "Qtde."
        dgi.MinWidth = 120
        dgi.Binding = New Binding("Quantidade")
        dgi.ClipboardContentBinding = New Binding("Quantidade")
        dgi.CanUserSort = True
        ' Quantity is shown with the product's own number of fractional digits.
        dgi.Casas_Decimais = ProdutoAtual.Qtde_Fracionada_Casas_Decimais
        dgi.SortMemberPath = "Quantidade"

        _UC_Filtro_Busca = New UC_Detalhe_Prod_Serv_Lote_Filtro_Busca

        ' Base filter keeps only lots of the current product in the current branch; the column
        ' list names the fields the search selects.
        _Tela_Pesquisa_Lote = New Tela_Busca_Basicos(Of View_Prod_Serv_Lotes, View_Prod_Serv_Lotes)(Tela_Pai.Tela_Raiz, _
                                                                                                     Tela_Pai.Tela_Em_Si, _
                                                                                                     "Lotes - Busca", _
                                                                                                     Lote, _
                                                                                                     Nothing, _
                                                                                                     Lote.Text, _
                                                                                                     Nothing, _
                                                                                                     Function(F As View_Prod_Serv_Lotes) F.Ordem_Prod_Serv = ProdutoAtual.Ordem And F.Ordem_Filial = CType(Ambiente.Filial_Atual.Instancia, S9_Classe_Dados.Filiais).Ordem, _
                                                                                                     {"Lote", "Data_Fabricacao", _
                                                                                                         "Data_Validade", "Ordem", _
                                                                                                         "Quantidade"}, _
                                                                                                     "Lote", _
                                                                                                     Nothing, _
                                                                                                     Nothing, _
                                                                                                     New Thickness(30, 25, 30, 25), _
                                                                                                     Lote, _
                                                                                                     False, _
                                                                                                     False, _
                                                                                                     New DataGridColumn() {dg, dg_Fabricacao, dg_Validade, dgi}, _
                                                                                                     Nothing, _
                                                                                                     Estilo_Borda_Fundo_Modulos.Movimento, _
                                                                                                     0, _
                                                                                                     True, _
                                                                                                     True, _
                                                                                                     True, _
                                                                                                     "", _
                                                                                                     _UC_Filtro_Busca, _
                                                                                                     (S9DbContext.Modelo_Base.Campos_Validos_Linq_Select Or S9DbContext.Modelo_Base.Ignorar_Validos_Linq_Select), _
                                                                                                     Nothing)
        _Tela_Pesquisa_Lote.Lista_Cadastrados.Nao_Mostrar_Limpar_Layout_Disponivel = True
    End Sub

    Private Sub _Tela_Pesquisa_Adiciona_Filtro(e As Tela_Busca_Basica_Adiciona_FiltroEventArgs(Of View_Prod_Serv_Lotes)) Handles _Tela_Pesquisa_Lote.Adiciona_Filtro
        ' Adds a stock-greater-than-zero condition only when the checkbox is ticked; an unset
        ' (Nothing) state counts as unticked.
        If _UC_Filtro_Busca.CheckBox_Somente_Com_Estoque.IsChecked Then
            e.Filtro = Function(L) L.Quantidade > 0
        End If
    End Sub

    ''' <summary>
    ''' The search returns a list, but only the first lot is used; a Nothing or empty list leaves
    ''' the controller unchanged.
    ''' </summary>
    Private Sub _Tela_Pesquisa_Lote_Selecionou_Entidade(Entidades_Selecionada As List(Of View_Prod_Serv_Lotes)) Handles _Tela_Pesquisa_Lote.Selecionou_Entidade
        If Entidades_Selecionada Is Nothing = False Then
            If Entidades_Selecionada.Count = 0 Then Exit Sub

            Dim Lote_Selecionado As View_Prod_Serv_Lotes = Entidades_Selecionada.FirstOrDefault
            If Lote_Selecionado Is Nothing Then Exit Sub
            ' Lot, validity and manufacture date are copied together so the controller holds one
            ' consistent lot.
            Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Lote = Lote_Selecionado.Lote
            Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Data_Validade = Lote_Selecionado.Data_Validade
            Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Data_Fabricacao = Lote_Selecionado.Data_Fabricacao
        End If
    End Sub

    ''' <summary>
    ''' Commits one keyboard or reader entry. Checks run in a fixed order (pending grade, missing
    ''' lot in a lot count, missing series in a series count, pending edition), and each focuses the
    ''' offending field and stops before the controller is called.
    ''' </summary>
    Private Sub Carrega_Qtde_Teclado()
        If Qtde.IsEnabled = False And Left(Busca_Produto.Text, 1).Contains("*") Then
            Qtde.IsEnabled = True
        End If

        ' The product is looked up again from the field's current text, so the commit always uses
        ' the code now shown, not an earlier lookup.
        Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Acha_Produto(Busca_Produto.Text.Replace("*", ""))

        If Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Mostra_Msg_Grade Then
            Busca_Produto.Mensagem_Erro = "Produto com grade. Pressione seta para cima no campo código para selecionar tamanho e cor."
            Busca_Produto.Focus()
            Exit Sub
        ElseIf Ex_Enumeradores.Ler_Item(Of Enumerador.Tipos_Prod_Serv, String)(Tela_Pai.Controlador_Contagem.Linha.Tipo_Produtos) = Enumerador.Tipos_Prod_Serv.Lote _
                AndAlso String.IsNullOrEmpty(Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Lote) Then

            Lote.Mensagem_Erro = "O Lote precisa ser preenchido."
            Lote.Focus()

            Exit Sub
        ElseIf Ex_Enumeradores.Ler_Item(Of Enumerador.Tipos_Prod_Serv, String)(Tela_Pai.Controlador_Contagem.Linha.Tipo_Produtos) = Enumerador.Tipos_Prod_Serv.Serie _
                AndAlso String.IsNullOrEmpty(Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Serie) Then

            Serie.Mensagem_Erro = "A Serie precisa ser preenchida."
            Serie.Focus()

            Exit Sub
        ElseIf Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Mostra_Msg_Edicao Then
            Busca_Produto.Mensagem_Erro = "Produto com edição. Pressione seta para cima no campo código para selecionar a edição."
            Busca_Produto.Focus()
            Exit Sub
        End If

        Dim txt_Msg As String = String.Empty
        ' Defaults to the code field, so a generic or unmapped error returns focus there after the
        ' dialog.
        Dim ComponenteCausador As Control = Busca_Produto

        Try
            ' The controller registers the quantity; validation failures come back as exceptions
            ' that name the field at fault.
            Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Carrega_Qtde_Teclado()

            'Se for seleciona SOMENTE ENTRADA, então desabilita a qtde_fracionada e coloca 1 (pois no S9 não podemos ter quantidade negativo=estoque)
            If Informar_Teclado_Leitor.SelectedIndex <> 0 Then
                ' Any reading mode other than the first disables manual quantity, so each read
                ' counts the fixed value set just below.
                Qtde.IsEnabled = False
            End If

            ' Reached only on success: quantity goes back to 1 and lot, dates and series are
            ' cleared so the next item starts empty; on an exception these steps are skipped so
            ' the user can correct the input.
            Qtde.Valor = 1

            Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Lote = ""
            Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Data_Validade = Nothing
            Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Data_Fabricacao = Nothing
            Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Serie = ""

            ' The lists bind to controller collections that were changed in place, so their
            ' default views must be refreshed to show the new entry.
            CollectionViewSource.GetDefaultView(Lista_Erros.ItemsSource).Refresh()
            CollectionViewSource.GetDefaultView(Lista_Lidos.ItemsSource).Refresh()

            Busca_Produto.Focus()
            Busca_Produto.SelectAll()

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            txt_Msg = ex.Message
            ' Field names not listed here get no inline error, only the dialog with focus on the
            ' code field.
            Select Case ex.Nome_Campo
                Case "Produto"
                    ComponenteCausador = Busca_Produto
                    Busca_Produto.Mensagem_Erro = txt_Msg
                Case "Qtde"
                    ComponenteCausador = Qtde
                    Qtde.Mensagem_Erro = txt_Msg
                Case "Validade"
                    ComponenteCausador = Data_Validade
                    Data_Validade.Mensagem_Erro = txt_Msg

                Case "Lote"
                    ComponenteCausador = Lote
                    Lote.Mensagem_Erro = txt_Msg

                Case "Série"
                    ComponenteCausador = Serie
                    Serie.Mensagem_Erro = txt_Msg
            End Select
        Catch ex As Excecoes.Validacao.Campo_Incorreto
            txt_Msg = ex.Message

            ' Only an incorrect quantity is mapped to a field; other names fall back to the dialog
            ' alone.
            Select Case ex.Nome_Campo
                Case "Qtde"
                    ComponenteCausador = Qtde
                    Qtde.Mensagem_Erro = txt_Msg
            End Select
        Catch ex As Exception
            txt_Msg = ex.Message
        End Try

        ' A non-empty message means the commit failed; the dialog returns focus to the field that
        ' caused it.
        If txt_Msg.Length > 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", txt_Msg, , , , , Tamanhos_Dialogo_Modal.Media, , ComponenteCausador)
        Else
            Busca_Produto.Focus()
        End If

    End Sub

    Private Sub Chama_Tela_Detalhe_Grade()
        ' Gets the quantity field and the typed code; the selection comes back through the
        ' WithEvents field to _Tela_Detalhe_Grade_Selecionou_Entidade.
        _Tela_Detalhe_Grade = New Tela_Busca_Produtos_Grade(Tela_Pai.Tela_Raiz,
                                                                        Tela_Pai.Tela_Em_Si,
                                                                        Qtde,
                                                                        Busca_Produto.Text,
                                                                        Busca_Produto,
                                                                        Estilo_Borda_Fundo_Modulos.Movimento)
    End Sub

    Private Sub Chama_Tela_Detalhe_Edicao()
        ' Same as the grade popup, but the result arrives through
        ' _Tela_Detalhe_Edicao_Selecionou_Entidade.
        _Tela_Detalhe_Edicao = New Tela_Busca_Produtos_Edicao(Tela_Pai.Tela_Raiz,
                                                                        Tela_Pai.Tela_Em_Si,
                                                                        Qtde,
                                                                        Busca_Produto.Text,
                                                                        Busca_Produto,
                                                                        Estilo_Borda_Fundo_Modulos.Movimento)
    End Sub

    ''' <summary>
    ''' Reads the collector file on a thread-pool task so the screen stays responsive; the
    ''' Dispatcher is passed so the controller can reach the UI thread.
    ''' </summary>
    Private Async Sub Carrega_Arquivo_Contagem()
        Dim NomeArquivo As String = Nothing

        Await Task.Run(Sub()
                           Dim Erro As String = ""

                           Try
                               Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Carrega_Arquivo_Coletor_Padrao(NomeArquivo, Dispatcher)
                           Catch ex As Exception
                               ' The exception is turned into text inside the task, so the UI
                               ' callback below can report it in a dialog.
                               Erro = ex.Message
                           End Try

                           ' The wait animation, list refresh and dialog touch UI objects, so they
                           ' are posted to the UI thread rather than run on the worker.
                           Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                                     Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Arquivo)
                                                                     _Espera_Circular_Arquivo = Nothing

                                                                     'Passamos isto para o dispatcher, pois as listas estão com o code nas views.
                                                                     CollectionViewSource.GetDefaultView(Lista_Erros.ItemsSource).Refresh()
                                                                     CollectionViewSource.GetDefaultView(Lista_Lidos.ItemsSource).Refresh()

                                                                     ' Whitespace-only error text is ignored; a real
                                                                     ' error is shown with focus going to the parent's
                                                                     ' B_Novo button.
                                                                     If Erro.Trim.Length > 0 Then
                                                                         Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Erro, , , , , Tamanhos_Dialogo_Modal.Media, , Tela_Pai.B_Novo)
                                                                     End If
                                                                 End Sub))
                       End Sub)
    End Sub
End Class

' Abstract WPF control that shows the product and service items of a movement inside a parent
' movement screen. It lets the user switch between four layouts, view item details, and edit or
' delete items. Configurar must run first: it stores the parent screen and inserts the header
' control built by the subclass, and later handlers reach all item data through
' Tela_Pai.Controlador_Movimento. The selected item is read from whichever of the three item views
' is visible. Edit and delete first pass blocking checks on the movement, then the subclass's
' Validar_Dados_Linha_Item, and only then act on Controlador_Itens. The chosen layout is saved per
' user and screen type under ULTIMO_LAYOUT_UTILIZADO and restored when the control loads.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

''' <summary>
''' Subclasses supply the header control through Criar_Cabecalho_Prod_Serv and the per-item
''' validation through Validar_Dados_Linha_Item; everything else is shared here.
''' </summary>
Public MustInherit Class UC_Movimento_Prod_Serv
    Inherits UserControl

#Region " Enumeradores e classes "

    ''' <summary>
    ''' Layouts are persisted as their integer codes (0 to 3) through Ex_Enumeradores.Ler_Codigo.
    ''' Renumbering a member would make saved preferences restore a different layout.
    ''' </summary>
    Private Enum Layout_Prod_Serv
        <Enumerador(0, "")> Simples = 0
        <Enumerador(1, "")> Medio = 1
        <Enumerador(2, "")> Completo = 2
        <Enumerador(3, "")> Completo_X2 = 3
    End Enum

    ''' <summary>
    ''' Tells Validar_Dados_Linha_Item whether the check is for an edit or for a removal, so one
    ''' override can apply different rules to each.
    ''' </summary>
    Protected Enum Acao_Validacao
        Editar
        Apagar
    End Enum

#End Region

#Region " Propriedades próprias "

    ''' <summary>
    ''' Assigned only in Configurar. Code that reads Tela_Pai depends on Configurar having run.
    ''' </summary>
    Private _Tela_Pai As MovementScreenBase
    Private _UC_Movimento_Prod_Serv_Cabecalho As UC_Movimento_Prod_Serv_Cabecalho
    ''' <summary>
    ''' Backing field for the lazily built Configuracoes_Prod_Serv property; it stays Nothing until
    ''' a layout is first read or saved.
    ''' </summary>
    Private _Configuracoes_Prod_Serv As Classe_Configuracoes_Filtros

    ''' <summary>
    ''' Always Sem_Tela. The help file and the removal log both receive this value.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Sem_Tela
        End Get
    End Property
    Public ReadOnly Property Tela_Pai As MovementScreenBase
        Get
            Return _Tela_Pai
        End Get
    End Property
    Public ReadOnly Property UC_Movimento_Prod_Serv_Cabecalho As UC_Movimento_Prod_Serv_Cabecalho
        Get
            Return _UC_Movimento_Prod_Serv_Cabecalho
        End Get
    End Property

#End Region

#Region " Classes filhas "

    Protected MustOverride Function Criar_Cabecalho_Prod_Serv() As UC_Movimento_Prod_Serv_Cabecalho
    Protected MustOverride Function Validar_Dados_Linha_Item(Retorno_Foco As Control,
                                                             Item As Movimento_Item,
                                                             Acao As Acao_Validacao) As Boolean
#End Region

#Region " Eventos públicos "

    ''' <summary>
    ''' Stores the parent before creating the header, so the subclass factory can already read
    ''' Tela_Pai.
    ''' </summary>
    Public Sub Configurar(Tela_Pai As MovementScreenBase)
        Me._Tela_Pai = Tela_Pai

        Me._UC_Movimento_Prod_Serv_Cabecalho = Criar_Cabecalho_Prod_Serv()

        '  Adicionar UC de cabeçalho
        If Me.Grid_Container_Cabecalho.Children.Count > 0 Then
            Me.Grid_Container_Cabecalho.Children.Clear()
        End If

        Me.Grid_Container_Cabecalho.Children.Add(Me._UC_Movimento_Prod_Serv_Cabecalho)

        ' Selecting the first row can raise SelectionChanged, which runs the shared selection
        ' handler and loads that item's details.
        Me.Lista_Itens.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Shared wrapper around Dialogo.Exibir that shows a medium modal with centered text and no
    ''' callback. Retorno_Foco and Dialogo_Erro are passed through unchanged.
    ''' </summary>
    Public Sub Exibir_Dialogo(Titulo As String,
                              Mensagem As String,
                              Optional Retorno_Foco As UIElement = Nothing,
                              Optional Dialogo_Erro As Boolean = False)
        Dim Funcao_Retorno As Dialogo.CallBack_Opcional = Nothing
        Dialogo.Exibir(Me._Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Titulo, Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Retorno_Foco,
                       Funcao_Retorno, "", TextAlignment.Center, Dialogo_Erro, True)
    End Sub

#End Region

#Region " Eventos privados "

    ''' <summary>
    ''' The photo is taken from the line currently held in Controlador_Itens at index Posicao_Foto,
    ''' and Ordem_Prod_Serv plays no part. Nothing happens when no line is loaded.
    ''' </summary>
    Public Sub Mostra_Foto_Prod_Serv(Posicao_Foto As Integer, UC_Det As MovimentoDetalhesProduto, Ordem_Prod_Serv As Long)
        If Me.Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha Is Nothing Then Exit Sub

        Dim Foto_Atual = Me.Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Controlador_Prod_Serv.Controlador_Fotos.Foto_Source(Posicao_Foto)
        UC_Det.Foto_Cabecalho.Source = Foto_Atual
    End Sub

    ''' <summary>
    ''' Shows details for the line being edited, not for the row selected in the list. It exits
    ''' quietly when the control has no parent or movement yet.
    ''' </summary>
    Public Sub Exibe_Detalhes_Produto_Edicao()
        '  Selecionar o produto da linha em edição para exibição / carregamento de ItemTemplate xceed


        If Me._Tela_Pai Is Nothing Then Exit Sub
        If Me.Tela_Pai.Controlador_Movimento Is Nothing Then Exit Sub

        Dim Produto_Exibir = Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha
        Exibir_Detalhes_Produto(Produto_Exibir)

    End Sub
    ''' <summary>
    ''' Unlike Exibir_Detalhes_Produto, this path always loads photo 0, whatever the
    ''' VISUALIZAR_PROD_SERV_FOTO setting. It also takes stock from Classe_ProdServ_Estoque for the
    ''' current branch, without size, color or edition.
    ''' </summary>
    Public Sub Exibe_Detalhes_Produto_Selecionado()
        '  Selecionar o produto da linha selecionado para exibição / carregamento de ItemTemplate xceed

        If Me._Tela_Pai Is Nothing Then Exit Sub
        Dim Produto_Exibir = Retorna_Item_Selecionado()
        If Produto_Exibir Is Nothing Then Exit Sub

        Dim Foto_Atual = Produto_Exibir.Controlador_Prod_Serv.Controlador_Fotos.Foto_Source(0)

        Tela_Pai.Detalhe_Prod_Serv.Foto_Cabecalho.Source = Foto_Atual

        ' Stock is queried again on every selection or focus change, so the panel reflects current
        ' stock rather than a cached value.
        Produto_Exibir.Qtde_Estoque = Classe_ProdServ_Estoque.Quantidade_Em_Estoque(Produto_Exibir.Linha_Banco_Dados.Ordem_Prod_Serv, Ambiente.Filial_Atual.Instancia.Ordem)
        Produto_Exibir.Carregar_Localizacao_Prod_Serv()
        ' Asks the parent screen to show a MovimentoDetalhesProduto bound to this item.
        Me._Tela_Pai.Trocar_Coringa(Of MovimentoDetalhesProduto)(Produto_Exibir, Nothing)

    End Sub
    Public Sub Exibir_Detalhes_Produto(Prod_Serv_Exibir As Movimento_Item)

        ' A Nothing item is ignored with no message.
        If Prod_Serv_Exibir Is Nothing = False Then

            ' A line with an empty Codigo has no product chosen yet, so no details are shown.
            If Prod_Serv_Exibir.Linha_Banco_Dados.Codigo = "" Then Exit Sub

            '  Tratar de obter foto ... scroll de fotos para múltiplas imagens.
            Dim Ver_Foto As Boolean = Me.Tela_Pai.Controlador_Movimento.Configuracoes_Movimento.VISUALIZAR_PROD_SERV_FOTO

            If Ver_Foto Then
                Mostra_Foto_Prod_Serv(0, Me._Tela_Pai.Detalhe_Prod_Serv, Prod_Serv_Exibir.Linha_Banco_Dados.Ordem_Prod_Serv)
            End If

            ' Stock is resolved per branch, product, type, size, color and edition. The Tipo
            ' string is converted to the Tipos_Prod_Serv enum first, and the last three arguments
            ' are fixed at 0.
            Prod_Serv_Exibir.Qtde_Estoque = Funcoes_Util_Dados.Retorna_Estoque(Ambiente.Filial_Atual.Instancia.Ordem, Prod_Serv_Exibir.Linha_Banco_Dados.Ordem_Prod_Serv, Ex_Enumeradores.Ler_Item(Of Enumerador.Tipos_Prod_Serv, String)(Prod_Serv_Exibir.Linha_Banco_Dados.Tipo, False), Prod_Serv_Exibir.Linha_Banco_Dados.Ordem_Tamanho, Prod_Serv_Exibir.Linha_Banco_Dados.Ordem_Cor, Prod_Serv_Exibir.Linha_Banco_Dados.Ordem_Edicao, 0, 0, 0).Estoque_Atual

            Prod_Serv_Exibir.Carregar_Localizacao_Prod_Serv()

            Me._Tela_Pai.Trocar_Coringa(Of MovimentoDetalhesProduto)(Prod_Serv_Exibir, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Passes the selection through even when it is Nothing; Editar_Prod_Serv shows the "select an
    ''' item" message in that case.
    ''' </summary>
    Private Sub Button_Editar_Item_Click(sender As Object, e As RoutedEventArgs) Handles Button_Editar_Item.Click
        Dim Item_Selecionado = Retorna_Item_Selecionado()
        Editar_Prod_Serv(Item_Selecionado)
    End Sub
    ''' <summary>
    ''' Loads the item into the editing line and flags it as being edited. It records the current
    ''' quantity as Quantidade_Anterior so later code can compare the new quantity with the old one,
    ''' then focuses the header's quantity field.
    ''' </summary>
    Protected Overridable Sub Continua_Editar_Item(Item_Selecionado As Movimento_Item)
        Try

            Me.Tela_Pai.Controlador_Movimento.Controlador_Itens.Edita_Linha(Item_Selecionado)

            Me.Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Editando = True
            Me.Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Quantidade_Anterior = Me.Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Quantidade
            Me._UC_Movimento_Prod_Serv_Cabecalho.Qtde.Focus()

            Exibe_Detalhes_Produto_Edicao()

        Catch ex As Exception
            ' On any failure, the editing flag is cleared and a fresh line is started, so the
            ' header is not left holding a half-loaded item.
            Me.Tela_Pai.Controlador_Movimento.Controlador_Itens.Linha.Editando = False
            Me.Tela_Pai.Controlador_Movimento.Controlador_Itens.Nova_Linha()

            Exibir_Dialogo("Atenção", ex.Message, Me.Button_Editar_Item)

        End Try

    End Sub
    ''' <summary>
    ''' Only Serie and Lote items have a detail view. Other types fall through the Select and do
    ''' nothing, and the selection handler disables the button for them anyway.
    ''' </summary>
    Private Sub Button_Detalhe_Item_Click(sender As Object, e As RoutedEventArgs) Handles Button_Detalhe_Item.Click
        Dim Item_Selecionado = Retorna_Item_Selecionado()

        If Item_Selecionado Is Nothing Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Editar", "Selecione um item para visualizar o detalhe.",,, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing)
            Exit Sub
        End If

        ' Tipo is stored as a string code and converted to the enum before matching.
        Select Case Ex_Enumeradores.Ler_Item(Of Enumerador.Tipos_Prod_Serv, String)(Item_Selecionado.Linha_Banco_Dados.Tipo, False)
            Case Enumerador.Tipos_Prod_Serv.Serie
                Me.UC_Movimento_Prod_Serv_Cabecalho.Mostrar_Series(Item_Selecionado, True, Button_Detalhe_Item)

            Case Enumerador.Tipos_Prod_Serv.Lote
                Me.UC_Movimento_Prod_Serv_Cabecalho.Mostrar_Lotes(Item_Selecionado, True, Button_Detalhe_Item)

        End Select

    End Sub
    ''' <summary>
    ''' When the item was not added to the list, the editing line is reset to the movement's
    ''' defaults: price table, sellers 1 and 2, and the commissioned person, by both order and
    ''' code/name.
    ''' </summary>
    Private Async Sub Concluir_Adicionar(Adicionou_Na_Lista As Boolean, Linha_Edicao As Movimento_Item)

        If Adicionou_Na_Lista = False Then Me.Tela_Pai.Controlador_Movimento.Controlador_Itens.Inicializa_Padroes_Linha(Me.Tela_Pai.Controlador_Movimento.Linha.Ordem_Tabela_Preco,
                                                                                                                        Me.Tela_Pai.Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem,
                                                                                                                        Me.Tela_Pai.Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem,
                                                                                                                        Me.Tela_Pai.Controlador_Movimento.Controlador_Comissionado.Linha.Ordem,
                                                                                                                        Me.Tela_Pai.Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo,
                                                                                                                        Me.Tela_Pai.Controlador_Movimento.Controlador_Vendedor_1.Linha.Nome,
                                                                                                                        Me.Tela_Pai.Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo,
                                                                                                                        Me.Tela_Pai.Controlador_Movimento.Controlador_Vendedor_2.Linha.Nome,
                                                                                                                        Me.Tela_Pai.Controlador_Movimento.Controlador_Comissionado.Linha.Codigo,
                                                                                                                        Me.Tela_Pai.Controlador_Movimento.Controlador_Comissionado.Linha.Nome)
    End Sub
    ''' <summary>
    ''' One handler serves selection and focus events of Lista_Itens and Grid_Itens;
    ''' Grid_Itens_Completo is not wired here.
    ''' </summary>
    Private Sub Lista_Itens_SelectionChanged_Got_Focus() Handles Lista_Itens.SelectionChanged, Grid_Itens.GotFocus, Grid_Itens.SelectionChanged, Lista_Itens.GotFocus

        Dim Item = Retorna_Item_Selecionado()

        If Item Is Nothing Then Exit Sub
        If Item Is Nothing Then Exit Sub

        ' List(Of Object).Contains compares with Equals. Tipo must therefore match the value
        ' returned by Ler_Codigo in both type and value; for example, Tipo equal to the Serie code
        ' enables the Detalhe button.
        Dim Tipos_Necessita_Selecao As New List(Of Object) From {Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie),
                                                                  Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Lote)}

        Button_Detalhe_Item.IsEnabled = Tipos_Necessita_Selecao.Contains(Item.Linha_Banco_Dados.Tipo)

        Exibe_Detalhes_Produto_Selecionado()

    End Sub

    ''' <summary>
    ''' Each layout handler shows exactly one of the three item views, so Retorna_Item_Selecionado
    ''' always has one visible view to read from. Cab_Medio is shown only by the Medio layout.
    ''' </summary>
    Private Sub Template_Simples_Checked(sender As Object, e As RoutedEventArgs) Handles Template_Simples.Checked
        Modulo_Visibilidade.SetVisibilidade_Atual(Lista_Itens, True)
        Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Itens, False)
        Modulo_Visibilidade.SetVisibilidade_Atual(Cab_Medio, False)
        Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Itens_Completo, False)

        ' The resource key comes from an overridable method, so subclasses can use other
        ' templates. FindResource throws if the key is missing.
        Me.Lista_Itens.ItemTemplate = Me.FindResource(Retorna_Nome_Template_Simples)
        Me.Lista_Itens.Style = Me.FindResource("Alinha_Icone_WrapPanel")


        ' The menu is dismissed before the choice is saved. Each layout handler ends this way.
        Me.Oculta_Menu_Templates()
        Me.Atualizar_Layout_Utilizado(Layout_Prod_Serv.Simples)

    End Sub
    Private Sub Template_Medio_Checked(sender As Object, e As RoutedEventArgs) Handles Template_Medio.Checked

        Modulo_Visibilidade.SetVisibilidade_Atual(Lista_Itens, True)
        Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Itens, False)
        Modulo_Visibilidade.SetVisibilidade_Atual(Cab_Medio, True)
        Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Itens_Completo, False)

        Me.Lista_Itens.ItemTemplate = Me.FindResource(Retorna_Nome_Template_Medio)
        Me.Lista_Itens.Style = Me.FindResource("Alinha_Icone_StackPanel")

        Me.Oculta_Menu_Templates()
        Me.Atualizar_Layout_Utilizado(Layout_Prod_Serv.Medio)

    End Sub
    ''' <summary>
    ''' Completo reuses Grid_Itens with its own columns, so no template or style is swapped.
    ''' </summary>
    Private Sub Template_Completo_Checked(sender As Object, e As RoutedEventArgs) Handles Template_Completo.Checked

        Modulo_Visibilidade.SetVisibilidade_Atual(Lista_Itens, False)
        Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Itens, True)
        Modulo_Visibilidade.SetVisibilidade_Atual(Cab_Medio, False)
        Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Itens_Completo, False)

        Me.Oculta_Menu_Templates()
        Me.Atualizar_Layout_Utilizado(Layout_Prod_Serv.Completo)

    End Sub
    Private Sub Template_Completo_X2_Checked(sender As Object, e As RoutedEventArgs) Handles Template_Completo_X2.Checked

        Modulo_Visibilidade.SetVisibilidade_Atual(Lista_Itens, False)
        Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Itens, False)
        Modulo_Visibilidade.SetVisibilidade_Atual(Cab_Medio, False)
        Modulo_Visibilidade.SetVisibilidade_Atual(Grid_Itens_Completo, True)

        Me.Oculta_Menu_Templates()
        Me.Atualizar_Layout_Utilizado(Layout_Prod_Serv.Completo_X2)

    End Sub

    ''' <summary>
    ''' Raises a synthetic left-button MouseDown followed by MouseUp on Menu_Templates, so any
    ''' handler that reacts to a full press and release runs as if the user had clicked.
    ''' </summary>
    Private Sub Oculta_Menu_Templates()
        Me.Menu_Templates.RaiseEvent(New MouseButtonEventArgs(Mouse.PrimaryDevice, 0, MouseButton.Left) With {.RoutedEvent = UIElement.MouseDownEvent})
        Me.Menu_Templates.RaiseEvent(New MouseButtonEventArgs(Mouse.PrimaryDevice, 0, MouseButton.Left) With {.RoutedEvent = UIElement.MouseUpEvent})
    End Sub

    ''' <summary>
    ''' Blocking checks run in a fixed order before any selection is read: effectivated stock or
    ''' finance, then an authorized document "55", then consignment. Each shows its own message and
    ''' stops.
    ''' </summary>
    Private Sub Button_Apagar_Item_Click() Handles Button_Apagar_Item.Click
        ' Or evaluates both flags; either one being true blocks removal.
        If Me.Tela_Pai.Controlador_Movimento.Linha.Efetivado_Estoque Or Me.Tela_Pai.Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Dialogo.Exibir(Me._Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si,
                           "Apagar",
                           "Essa " & Me.Tela_Pai.Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não é possível apagar.",
                           ,, False, "", Tamanhos_Dialogo_Modal.Medio,
                           Nothing, Me.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
            Exit Sub
        End If

        ' Tem_Documento guards the Resumo_Documento lookup through AndAlso. A blank or whitespace
        ' protocol counts as not authorized, so removal is allowed.
        If Me.Tela_Pai.Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") AndAlso Not String.IsNullOrWhiteSpace(Me.Tela_Pai.Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Protocolo_Autorizacao) Then
            Me.Exibir_Dialogo("Atenção", "Esta " & Me.Tela_Pai.Controlador_Movimento.Entrada_Saida_Minusculo & " já teve a NF-e autorizada e não é possível apagar.", Me.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
            Exit Sub
        End If

        If Me.Tela_Pai.Controlador_Movimento.Operacao_Consignacao Then
            Me.Exibir_Dialogo("Atenção", "Esta " & Me.Tela_Pai.Controlador_Movimento.Entrada_Saida_Minusculo & "  foi gerada por um acerto de consignação e não é possível apagar.", Me.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
            Exit Sub
        End If

        Dim Item_Selecionado = Retorna_Item_Selecionado()

        If Item_Selecionado Is Nothing Then
            Dialogo.Exibir(Me._Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Apagar", "Selecione ao menos um produto ou serviço para remover.",,, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
            Exit Sub
        End If

        ' The subclass gets the final say; when it returns False, nothing is removed.
        If Me.Validar_Dados_Linha_Item(Me.Button_Apagar_Item, Item_Selecionado, Acao_Validacao.Apagar) Then
            Continua_Apagando_Produto(Item_Selecionado)
        End If
    End Sub

    ''' <summary>
    ''' The row is marked as excluded through Controlador_Itens rather than removed from the view
    ''' here.
    ''' </summary>
    Protected Overridable Sub Continua_Apagando_Produto(Item_Selecionado As Movimento_Item)
        '  Marca a linha selecionada como excluída
        Try
            Me.Tela_Pai.Controlador_Movimento.Controlador_Itens.Marca_Linha_Excluida(Item_Selecionado)

        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Pai.Tela_Em_Si, "Atenção", ex.Message,,, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.Button_Apagar_Item)
            ' Leaving here on failure also skips the log entry below, so only successful removals
            ' are logged.
            Exit Sub

        End Try

        ' The log entry records the movement's Sequencia, not the removed item.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Movimentos, Me.Tela_Enum,
                                      Funcoes_Util_Dados.Tipo_Log.Edição, Funcoes_Util_Dados.Nivel_Log.Aviso,
                                      "Alteração / remoção de produtos lançados", Me.Tela_Pai.Controlador_Movimento.Linha.Sequencia)

    End Sub

    ''' <summary>
    ''' Handled is set up front and reset for every key except F1 on fiscal-note operations, so all
    ''' other keys keep bubbling to the parent.
    ''' </summary>
    Private Sub UC_Movimento_Prod_Serv_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        Select Case e.Key
            Case Key.F1

                If Me.Tela_Pai.Controlador_Movimento.Tipo_Operacao = Enumerador.Tipos_Operacao.Notas_Fiscais Then
                    Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
                Else
                    e.Handled = False
                End If

            Case Else
                e.Handled = False

        End Select

    End Sub

    ''' <summary>
    ''' Deferred to Render priority so rows just added are in the views before scrolling. It scrolls
    ''' all three views to their last item, then pushes any custom scrollbar found in the two grids
    ''' to its maximum.
    ''' </summary>
    Public Sub Descer_Lista_Itens()
        Me.Dispatcher.BeginInvoke(New UiCallback(
           Sub()
               Me.Grid_Itens.ScrollIntoView(Me.Grid_Itens.Items.Item(Me.Grid_Itens.Items.Count - 1))
               Me.Lista_Itens.ScrollIntoView(Me.Lista_Itens.Items.Item(Me.Lista_Itens.Items.Count - 1))
               Me.Grid_Itens_Completo.ScrollIntoView(Me.Grid_Itens_Completo.Items.Item(Me.Grid_Itens_Completo.Items.Count - 1))

               Dim Scroll_Grid = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Children(Me.Grid_Itens, GetType(JaltaRioScrollBar)).FirstOrDefault
               Dim Scroll_Grid_Completo = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Children(Me.Grid_Itens_Completo, GetType(JaltaRioScrollBar)).FirstOrDefault

               If Scroll_Grid Is Nothing = False Then CType(Scroll_Grid, JaltaRioScrollBar).Descer_Maximo()
               If Scroll_Grid_Completo Is Nothing = False Then CType(Scroll_Grid_Completo, JaltaRioScrollBar).Descer_Maximo()

           End Sub), Threading.DispatcherPriority.Render)
    End Sub
    ''' <summary>
    ''' Runs the same effectivation and document "55" checks as removal, without the consignment
    ''' check. Validation then runs before the permission step.
    ''' </summary>
    Public Sub Editar_Prod_Serv(Linha As Movimento_Item)
        If Me.Tela_Pai.Controlador_Movimento.Linha.Efetivado_Estoque Or Me.Tela_Pai.Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Me.Exibir_Dialogo("Atenção", "Esta " & Me.Tela_Pai.Controlador_Movimento.Entrada_Saida_Minusculo & " já foi efetivada e não pode ser editada.", Me.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
            Exit Sub
        End If

        If Me.Tela_Pai.Controlador_Movimento.Controlador_Documentos_Fiscais.Tem_Documento("55") AndAlso Not String.IsNullOrWhiteSpace(Me.Tela_Pai.Controlador_Movimento.Controlador_Documentos_Fiscais.Resumo_Documento("55").Protocolo_Autorizacao) Then
            Me.Exibir_Dialogo("Atenção", "Esta " & Me.Tela_Pai.Controlador_Movimento.Entrada_Saida_Minusculo & " já teve a NF-e autorizada e não pode ser editada.", Me.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
            Exit Sub
        End If

        If Linha Is Nothing Then
            Me.Exibir_Dialogo("Atenção", "Selecione um produto ou serviço para editar.", Me.UC_Movimento_Prod_Serv_Cabecalho.Busca_ProdServ)
            Exit Sub
        End If

        If Validar_Dados_Linha_Item(Me.Button_Editar_Item, Linha, Acao_Validacao.Editar) = False Then Exit Sub

        ' Superusers skip the permission check and go straight to editing.
        If Ambiente.Usuario_Atual.Instancia.Superusuario Then
            Continua_Editar_Item(Linha)
        Else
            Permite_Editar_Prod_Serv(Linha)
        End If

    End Sub
    ''' <summary>
    ''' Non-superusers can edit only with PODE_LIBERAR_EXCLUIR_PRODUTOS. Without it nothing happens
    ''' and no message is shown. Subclasses may override this to ask for a release instead.
    ''' </summary>
    Public Overridable Sub Permite_Editar_Prod_Serv(Linha As Movimento_Item)
        If Me.Tela_Pai.Controlador_Movimento.Permissoes_Movimento.PODE_LIBERAR_EXCLUIR_PRODUTOS Then
            Continua_Editar_Item(Linha)
        End If
    End Sub

    ''' <summary>
    ''' Resource keys for the Simples and Medio item templates; subclasses override these to point
    ''' at their own templates.
    ''' </summary>
    Protected Overridable Function Retorna_Nome_Template_Simples() As String
        Return "Simples"
    End Function
    Protected Overridable Function Retorna_Nome_Template_Medio() As String
        Return "Medio"
    End Function
    ''' <summary>
    ''' Views are checked in order Lista_Itens, Grid_Itens, Grid_Itens_Completo, and the first
    ''' visible one wins. It returns Nothing when no view is visible or the visible one has no
    ''' selection.
    ''' </summary>
    Protected Function Retorna_Item_Selecionado() As Movimento_Item
        Dim Item_Selecionado As Movimento_Item = Nothing

        If Me.Lista_Itens.Visibility = Visibility.Visible Then
            Item_Selecionado = Me.Lista_Itens.SelectedItem

        ElseIf Me.Grid_Itens.Visibility = Visibility.Visible Then
            Item_Selecionado = Me.Grid_Itens.SelectedItem

        ElseIf Me.Grid_Itens_Completo.Visibility = Visibility.Visible Then
            Item_Selecionado = Me.Grid_Itens_Completo.SelectedItem

        End If

        Return Item_Selecionado
    End Function

    ''' <summary>
    ''' Built on first use and keyed by database connection, user Ordem and the parent's screen
    ''' type. It therefore needs Tela_Pai, and settings are separate per user and per screen type.
    ''' </summary>
    Private ReadOnly Property Configuracoes_Prod_Serv As Classe_Configuracoes_Filtros
        Get
            If Me._Configuracoes_Prod_Serv Is Nothing Then Me._Configuracoes_Prod_Serv = New Classe_Configuracoes_Filtros(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, 0, Ambiente.Usuario_Atual.Instancia.Ordem, Ex_Enumeradores.Ler_Codigo(Me.Tela_Pai.Tipo_Tela), "ULTIMO_LAYOUT_UTILIZADO", True)

            Return Me._Configuracoes_Prod_Serv
        End Get
    End Property
    ''' <summary>
    ''' With nothing saved, the Simples code is the default. For example, a stored 2 restores
    ''' Completo and a missing value restores Simples.
    ''' </summary>
    Private Function Ultimo_Layout_Utilizado() As Layout_Prod_Serv
        Dim Nome_Layout As Integer = Me.Configuracoes_Prod_Serv.Valor_Campo("ULTIMO_LAYOUT_UTILIZADO", Ex_Enumeradores.Ler_Codigo(Layout_Prod_Serv.Simples))

        Return Ex_Enumeradores.Ler_Item(Of Layout_Prod_Serv, Integer)(Nome_Layout)
    End Function
    ''' <summary>
    ''' Ignored before Configurar. Each layout change writes the value and saves it synchronously.
    ''' </summary>
    Private Sub Atualizar_Layout_Utilizado(Layout As Layout_Prod_Serv)
        If Me.Tela_Pai Is Nothing Then Exit Sub

        Me.Configuracoes_Prod_Serv.Valor_Campo("ULTIMO_LAYOUT_UTILIZADO") = Ex_Enumeradores.Ler_Codigo(Layout)
        Me.Configuracoes_Prod_Serv.Gravar_Lista_Sync()
    End Sub

    ''' <summary>
    ''' Setting IsChecked raises the matching Checked handler, which applies the visibility and
    ''' saves the same layout again. Reading the layout needs Tela_Pai, so Configurar must run
    ''' before the control loads.
    ''' </summary>
    Private Sub UC_Movimento_Prod_Serv_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Select Case Ultimo_Layout_Utilizado()
            Case Layout_Prod_Serv.Simples
                Me.Template_Simples.IsChecked = True

            Case Layout_Prod_Serv.Medio
                Me.Template_Medio.IsChecked = True

            Case Layout_Prod_Serv.Completo
                Me.Template_Completo.IsChecked = True

            Case Layout_Prod_Serv.Completo_X2
                Me.Template_Completo_X2.IsChecked = True

        End Select
    End Sub

#End Region

End Class

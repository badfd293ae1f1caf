' A WPF user control for entering the lots (batch, fabrication date, validity date, quantity) of
' one item in a stock count. It receives the count controller and the item, and binds to itself so
' the XAML sees Controlador and Contagem_Item. Adding a lot copies the item into a product summary
' and hands it to the product-count controller's Carrega_Qtde_Teclado, then clears that
' controller's lot fields. Removal takes lot entities out of the controller's context set, and the
' search window fills the lot fields from existing stock lots. Leaving through Voltar or Escape
' writes the lots' total to the item, saves it, hides the control and returns focus to the control
' given at construction.
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados.BindableBase
Imports System.Linq.Expressions
Imports System.Data.Entity
Imports System.Linq
Imports JaltaRio_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados.S9DbContext
Imports S9_Funcoes
Imports JaltaRioControls
Imports S9_Excecao
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input

Public Class UC_Contagem_Produtos_Lotes


#Region "Variaveis privadas"

    ''' <summary>
    ''' Passed as the filter panel to the search window, and replaced by a new instance on every
    ''' magnifier click.
    ''' </summary>
    Dim WithEvents _UC_Filtro_Busca As UC_Detalhe_Prod_Serv_Lote_Filtro_Busca

    ''Variaveis de Busca
    Dim WithEvents _Tela_Pesquisa As Tela_Busca_Basicos(Of View_Prod_Serv_Lotes, View_Prod_Serv_Lotes)
    ''VARIAVEIS PRIVADAS
    Private _Retorno_Foco As Control

#End Region

#Region "Propriedades Publicas"
    ''Classes Controladores
    Public Property Controlador As Classe_Contagem_Estoque

    ''VIEW PARA CONSULTA
    Public Property Contagem_Item As View_Contagem_Estoque_Itens

    ''' <summary>
    ''' Retorno_Foco may be Nothing, in which case closing the control moves focus nowhere.
    ''' </summary>
    Public Sub New(Controlador As Classe_Contagem_Estoque, Contagem_Item As View_Contagem_Estoque_Itens, ByVal Retorno_Foco As Control)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        Me.Controlador = Controlador
        Me.Contagem_Item = Contagem_Item

        ' Adicione qualquer inicialização após a chamada a InitializeComponent().
        _Retorno_Foco = Retorno_Foco
        ' Setting DataContext to the control itself lets the XAML bindings resolve against the
        ' public properties Controlador and Contagem_Item.
        DataContext = Me
    End Sub

#End Region


    ''' <summary>
    ''' Builds the product the count controller expects from the current item and lets
    ''' Carrega_Qtde_Teclado record the lot typed into the controller's Lote, Qtde and date fields.
    ''' </summary>
    Private Sub Carregar_Lote_Selecionado()
        Dim Produto As New View_Prod_Serv_Resumido_Saida
        ' Copies data from the count item into the new product summary.
        JaltaRio_Funcoes.Objetos.Transfere_Dados(Of View_Contagem_Estoque_Itens, View_Prod_Serv_Resumido_Saida)(Me.Contagem_Item, Produto)
        ' Ordem is assigned after the copy, so it holds Ordem_Prod_Serv whatever the copy left
        ' there.
        Produto.Ordem = Contagem_Item.Ordem_Prod_Serv

        ' Parar_Erro is True only while Carrega_Qtde_Teclado runs. The Finally block resets it
        ' even when the call throws, and the exception then reaches B_Adicionar_Click's handlers.
        Controlador.Controlador_Contagem_Produtos.Parar_Erro = True
        Try
            ''Carrega a quantidade
            Controlador.Controlador_Contagem_Produtos.Carrega_Qtde_Teclado(Produto, Me.Dispatcher)
        Finally
            Controlador.Controlador_Contagem_Produtos.Parar_Erro = False
        End Try

        ' Reached only when loading succeeded, so a rejected lot stays in the fields for
        ' correction while an accepted one is cleared for the next entry.
        Controlador.Controlador_Contagem_Produtos.Data_Fabricacao = Nothing
        Controlador.Controlador_Contagem_Produtos.Data_Validade = Nothing
        Controlador.Controlador_Contagem_Produtos.Qtde = 0
        Controlador.Controlador_Contagem_Produtos.Lote = ""

        ' Tells bindings that the item's total of launched lots changed, since the lot was added
        ' outside this property.
        Contagem_Item.Envia_Propriedade_Alterada("Quantidade_Lotes_Lancados")

    End Sub

    ''' <summary>
    ''' Objeto_Ative starts as the button itself. A validation exception swaps it for the input it
    ''' names, marks that input with the message, and the dialog reactivates it when closed.
    ''' </summary>
    Private Sub B_Adicionar_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar.Click
        Dim Objeto_Ative As Object = B_Adicionar

        Try
            ''Limpa as mensagens de erros
            Funcoes.Limpa_Mensagens_Erro(Me)

            ''Carrega um produto de acordo com o lote digitado
            Carregar_Lote_Selecionado()

            Numero_Lote.Focus()

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Both "Quantidade" and "Qtde" map to the same Quantidade input. A field name not
            ' listed leaves no input marked and returns to B_Adicionar.
            Select Case ex.Nome_Campo
                Case "Lote"
                    Objeto_Ative = Numero_Lote
                    Numero_Lote.Mensagem_Erro = ex.Message

                Case "Quantidade"
                    Objeto_Ative = Quantidade
                    Quantidade.Mensagem_Erro = ex.Message

                Case "Fabricação"
                    Objeto_Ative = Data_Fabricacao
                    Data_Fabricacao.Mensagem_Erro = ex.Message

                Case "Validade"
                    Objeto_Ative = Data_Validade
                    Data_Validade.Mensagem_Erro = ex.Message

                Case "Qtde"
                    Objeto_Ative = Quantidade
                    Quantidade.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Objeto_Ativador:=Objeto_Ative)

        Catch ex As Excecoes.Validacao.Campo_Incorreto
            ' These names differ from the blank-field ones: "Data Fabricação" here versus
            ' "Fabricação" above, and "Lotes-Quantidade" is specific to this case.
            Select Case ex.Nome_Campo
                Case "Data Fabricação"
                    Objeto_Ative = Data_Fabricacao
                    Data_Fabricacao.Mensagem_Erro = ex.Message

                Case "Lotes-Quantidade"
                    Objeto_Ative = Quantidade
                    Quantidade.Mensagem_Erro = ex.Message

                Case "Qtde"
                    Objeto_Ative = Quantidade
                    Quantidade.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Objeto_Ativador:=Objeto_Ative)

        Catch ex As Exception
            ' Any other failure marks no field and sends focus back to the Add button.
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Objeto_Ativador:=B_Adicionar)
        End Try
    End Sub

    ''' <summary>
    ''' Has no parameters so the Escape key handler can call it directly.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Qtde_Digitada takes the summed quantity of all launched lots before saving, so the item
        ' records that total.
        Contagem_Item.Qtde_Digitada = Contagem_Item.Quantidade_Lotes_Lancados

        ' Only the lot and dates are cleared before saving. Qtde keeps whatever value it has.
        Controlador.Controlador_Contagem_Produtos.Lote = ""
        Controlador.Controlador_Contagem_Produtos.Data_Fabricacao = Nothing
        Controlador.Controlador_Contagem_Produtos.Data_Validade = Nothing

        Controlador.Controlador_Contagem_Produtos.Gravar_Contagem_Estoque_Item(Contagem_Item)

        ' Hides the control with an animation. The callback runs afterwards and focuses
        ' Retorno_Foco only when one was supplied.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, CallBack:=New S9_Funcoes.Animacoes.Opacidade_CallBack(Sub() If _Retorno_Foco IsNot Nothing Then _Retorno_Foco.Focus()))
    End Sub

#Region "Remover"
    ''' <summary>
    ''' SelectedIndex below zero means no row is selected, so the user is warned and nothing else
    ''' happens.
    ''' </summary>
    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        If Grid_Produtos.SelectedIndex < 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Remover", "Selecione ao menos um lote para remover.", , , False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Apagar)
            Exit Sub
        End If

        ' "Não" is the default button. The actual removal waits for Remover, which runs when the
        ' dialog completes.
        Dim Confirmar_Remover As New Dialogo(Tela_Raiz, Tela_em_Si, "Remover", "Deseja realmente remover o(s) lote(s) selecionado(s)?", _
                                             {"Sim", "Não"},
                                             {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , "Não",
                                             Tamanhos_Dialogo_Modal.Medio, , B_Apagar)
        AddHandler Confirmar_Remover.Dialogo_Concluido, AddressOf Remover


    End Sub

    ''' <summary>
    ''' Any answer other than "Não" proceeds with the removal.
    ''' </summary>
    Private Sub Remover(d As Dialogo, args As Dialogo_Concluido_EventArgs)
        If d.Botao_Selecionado = "Não" Then Exit Sub

        ''Converte para lista para poder fazer o foreach
        Dim Lotes_Selecionados = New List(Of Contagem_Estoque_Itens_Lotes)(Grid_Produtos.SelectedItems.Cast(Of Contagem_Estoque_Itens_Lotes))

        ''Apaga os Itens selecionados
        For Each Lote In Lotes_Selecionados
            ' Lots are removed through the controller's context set rather than from the grid. The
            ' count check below then looks at the item's lot collection after these removals.
            Controlador.Controlador_Contagem_Produtos.Contexto_Lista.Set(Of Contagem_Estoque_Itens_Lotes).Remove(Lote)
        Next

        ' Refreshes the bound total after the removals.
        Contagem_Item.Envia_Propriedade_Alterada("Quantidade_Lotes_Lancados")

        ' When no lots remain, the dialog hands focus to Numero_Lote instead of the Remove button,
        ' ready for a new entry.
        If Contagem_Item.NContagem_Estoque_Itens_Lotes.Count = 0 Then
            d.Retorno_Foco = Numero_Lote
        End If

    End Sub

    ''' <summary>
    ''' With zero rows in the grid, no confirmation is shown at all.
    ''' </summary>
    Private Sub B_Apagar_Tudo_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Tudo.Click
        Dim Qtde As Integer = Grid_Produtos.Items.Count
        If Qtde <= 0 Then Exit Sub

        Dim Confirmar_Remover As New Dialogo(Tela_Raiz, Tela_em_Si, "Remover", "Deseja realmente remover todos os lotes?",
                                             {"Sim", "Não"},
                                             {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , "Não",
                                             Tamanhos_Dialogo_Modal.Medio, , B_Apagar_Tudo)
        AddHandler Confirmar_Remover.Dialogo_Concluido, AddressOf Remover_Tudo
    End Sub

    Private Sub Remover_Tudo(d As Dialogo, args As Dialogo_Concluido_EventArgs)
        If d.Botao_Selecionado = "Não" Then Exit Sub

        ' RemoveRange takes the item's whole lot collection at once. Unlike Remover, focus is not
        ' redirected, so the dialog returns to B_Apagar_Tudo.
        Controlador.Controlador_Contagem_Produtos.Contexto_Lista.Set(Of Contagem_Estoque_Itens_Lotes).RemoveRange(Contagem_Item.NContagem_Estoque_Itens_Lotes)
        Contagem_Item.Envia_Propriedade_Alterada("Quantidade_Lotes_Lancados")
    End Sub

#End Region

#Region "Busca"
    ''' <summary>
    ''' Opens a lot search for this product, filling the lot fields from a chosen existing lot
    ''' instead of typing them.
    ''' </summary>
    Private Sub Numero_Lote_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Numero_Lote.Clicou_Lupa

        ' Each column is read-only and sortable by the same property it binds.
        Dim Coluna_Lote = New JaltaRioDataGridColuna_Texto With {.IsReadOnly = True,
                                                                  .Header = "Lote",
                                                                  .MinWidth = 100,
                                                                  .Binding = New Binding("Lote"),
                                                                  .ClipboardContentBinding = New Binding("Lote"),
                                                                  .CanUserSort = True,
                                                                  .SortMemberPath = "Lote"}

        Dim Coluna_Fabricacao = New JaltaRioDataGridColuna_DataHora With {.IsReadOnly = True,
                                                                           .Header = "Fabricação",
                                                                           .MinWidth = 80,
                                                                           .Binding = New Binding("Data_Fabricacao"),
                                                                           .ClipboardContentBinding = New Binding("Data_Fabricacao"),
                                                                           .CanUserSort = True,
                                                                           .SortMemberPath = "Data_Fabricacao"}

        Dim Coluna_Validade = New JaltaRioDataGridColuna_DataHora With {.IsReadOnly = True,
                                                                         .Header = "Validade",
                                                                         .MinWidth = 80,
                                                                         .Binding = New Binding("Data_Validade"),
                                                                         .ClipboardContentBinding = New Binding("Data_Validade"),
                                                                         .CanUserSort = True,
                                                                         .SortMemberPath = "Data_Validade"}

        ' Decimal places follow the item's fractional-quantity setting, so lot quantities display
        ' with the same precision as the count.
        Dim Coluna_Quantidade = New JaltaRioDataGridColuna_Numerica With {.IsReadOnly = True,
                                                                           .Header = "Qtde.",
                                                                           .MinWidth = 80,
                                                                           .Binding = New Binding("Quantidade"),
                                                                           .ClipboardContentBinding = New Binding("Quantidade"),
                                                                           .CanUserSort = True,
                                                                           .Casas_Decimais = Contagem_Item.Qtde_Fracionada_Casas_Decimais,
                                                                           .SortMemberPath = "Quantidade"}


        ' A fresh filter panel for each search, held WithEvents in the field above.
        _UC_Filtro_Busca = New UC_Detalhe_Prod_Serv_Lote_Filtro_Busca

        ' Starts with the text already in Numero_Lote. The first predicate keeps only lots with a
        ' quantity above zero. The second restricts results to this item's product and to the
        ' current branch's Ordem.
        _Tela_Pesquisa = New Tela_Busca_Basicos(Of View_Prod_Serv_Lotes, View_Prod_Serv_Lotes)(
           Me.Tela_Raiz, Me.Tela_em_Si, "Lotes - Busca", B_Adicionar, Nothing, Numero_Lote.Text,
           Function(L) L.Quantidade > 0,
            Function(L) L.Ordem_Prod_Serv = Contagem_Item.Ordem_Prod_Serv And L.Ordem_Filial = CType(Ambiente.Filial_Atual.Instancia, S9_Classe_Dados.Filiais).Ordem,
           {"Lote", "Data_Fabricacao", "Data_Validade", "Ordem", "Quantidade"}, "Lote", , , New Thickness(5), ,
           False, False, {Coluna_Lote, Coluna_Fabricacao, Coluna_Validade, Coluna_Quantidade}, , , , , , , , _UC_Filtro_Busca)
    End Sub

    ''' <summary>
    ''' After the search window closes, focus moves on to the next element.
    ''' </summary>
    Private Sub _Tela_Pesquisa_Fechou_Janela() Handles _Tela_Pesquisa.Fechou_Janela
        MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
    End Sub

    ''' <summary>
    ''' Only the first selected lot is used. A Nothing or empty list changes nothing.
    ''' </summary>
    Private Sub _Tela_Pesquisa_Selecionou_Entidade(Entidades_Selecionada As List(Of View_Prod_Serv_Lotes)) Handles _Tela_Pesquisa.Selecionou_Entidade
        If Entidades_Selecionada Is Nothing Then Exit Sub
        If Entidades_Selecionada.Count = 0 Then Exit Sub

        Dim Prod_Serv = Entidades_Selecionada.FirstOrDefault
        If Prod_Serv Is Nothing Then Exit Sub

        ' Fills the controller's lot fields, which the bound inputs display. Nothing is added
        ' until B_Adicionar is pressed.
        Controlador.Controlador_Contagem_Produtos.Data_Fabricacao = Prod_Serv.Data_Fabricacao
        Controlador.Controlador_Contagem_Produtos.Data_Validade = Prod_Serv.Data_Validade
        Controlador.Controlador_Contagem_Produtos.Lote = Prod_Serv.Lote
        Controlador.Controlador_Contagem_Produtos.Qtde = Prod_Serv.Quantidade

        ' Focus goes to Quantidade so the counted amount can be adjusted from the lot's stock
        ' quantity.
        Quantidade.Focus()
    End Sub

#End Region

#Region "Eventos"
    ''''Eventos
    Private Sub UC_Detalhe_Prod_Serv_Lote_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled is set first and undone in Case Else, so only Escape and F3 are consumed and
        ' other keys keep routing.
        e.Handled = True
        Select Case e.Key
            Case Key.Escape
                ' Both statements after Then sit on the single-line If, so Escape neither focuses
                ' nor closes while B_Voltar is disabled.
                If B_Voltar.IsEnabled Then B_Voltar.Focus() : B_Voltar_Click()

            Case Key.F3
                ' F3 jumps to the lot number input when it is enabled.
                If Numero_Lote.IsEnabled Then Numero_Lote.Focus()

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub UC_Detalhe_Prod_Serv_Lote_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ''Foca o foco na primeira tela
        MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
    End Sub

#End Region


End Class

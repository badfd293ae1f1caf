' Lets the user enter consignment settlement items from the product grid, by keyboard or by a code
' reader, and hands each entry to the controller of the parent screen, which it finds through the
' visual tree and caches. The three radio buttons set an index in Informar_Teclado_Leitor, which
' sets the controller's entry type and cancels any half-entered item. Buscar_Prod_Serv is the
' central path: it pushes the product, serial and lot boxes into their bindings, checks the
' required fields, asks the controller to locate and define the item and, in reader mode, confirms
' it at once. Serial and lot values live in Serie_Lancamento and Lote_Lancamento, filled by the
' lookup screens and cleared after an entry or cancel.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports enumTipo_Lancamento = S9_Ambiente.Enumerador.Movimento.Consignacao.Tipo_Lancamento

Partial Public Class ConsignmentItemsControl
    Implements INotifyPropertyChanged

#Region " Propriedades"


    Private _Lost_Focus_Prod_Serv_Desabilitado As Boolean
    Private _Tela_Pai As DockableScreen3
    ''' <summary>
    ''' Found on first access by walking up the visual tree and cached from then on; while no
    ''' ancestor DockableScreen3 exists the field stays Nothing, so the search repeats on the next
    ''' access and callers before the control is placed in a screen get Nothing.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As DockableScreen3
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of DockableScreen3)(Me)
            End If
            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Product lookup helper tied to Busca_Produto; its Linha_Detalhe is the product row that
    ''' Buscar_Prod_Serv copies to the controller and checks.
    ''' </summary>
    Private WithEvents _Detalhe_Prod_Serv_Lancamento As Detalhe_Prod_Serv

    Public Property Detalhe_Prod_Serv_Lancamento As Detalhe_Prod_Serv
        Get
            Return _Detalhe_Prod_Serv_Lancamento
        End Get
        Set(ByVal value As Detalhe_Prod_Serv)
            _Detalhe_Prod_Serv_Lancamento = value
        End Set
    End Property

    Private WithEvents _Tela_Pesquisa_Serie As Tela_Busca_Basico_Objeto(Of Consignacao_Itens_SerieDetalhe)
    ''' <summary>
    ''' Serial number of the item being entered; the setter raises PropertyChanged so the bound
    ''' Busca_Serie box follows it, and the value is set back to an empty string after an entry, a
    ''' cancel or a closed lookup.
    ''' </summary>
    Public Property Serie_Lancamento As String
        Set(ByVal value As String)
            _Serie_Lancamento = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Serie_Lancamento"))
        End Set
        Get
            Return _Serie_Lancamento
        End Get
    End Property

    Private WithEvents _Tela_Pesquisa_Lote As Tela_Busca_Basicos(Of View_Prod_Serv_Lotes, View_Prod_Serv_Lotes)
    ''' <summary>
    ''' Lot of the item being entered, handled the same way as Serie_Lancamento but for Busca_Lote.
    ''' </summary>
    Public Property Lote_Lancamento As String
        Set(ByVal value As String)
            _Lote_Lancamento = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Lote_Lancamento"))
        End Set
        Get
            Return _Lote_Lancamento
        End Get
    End Property

    Private _Alterando_Detalhe As Boolean

#End Region

#Region " Construtor"

    ''' <summary>
    ''' Raised by the Serie_Lancamento and Lote_Lancamento setters.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        ' Must come after InitializeComponent, because the named Busca_Produto element only exists
        ' once the XAML has been loaded.
        _Detalhe_Prod_Serv_Lancamento = New Detalhe_Prod_Serv(Busca_Produto, "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento", False, True)
        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        AddHandler Busca_Serie.Clicou_Lupa, AddressOf Serie_Clicou_Lupa
        ' Both lupas share one handler, which tells them apart by sender.
        AddHandler Busca_Lote.Clicou_Lupa, AddressOf Serie_Clicou_Lupa

    End Sub

#End Region

#Region " Eventos "

#Region " DataGrid "

    ''' <summary>
    ''' When the grid is re-sorted on a template column, its cell template is swapped for the one
    ''' that highlights the field now sorted on; sort paths not listed here leave the template as it
    ''' was.
    ''' </summary>
    Private Sub DataGrid_Produtos_Alterou_Ordenacao(ByVal sender As Object, ByVal e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles DataGrid_Produtos.Alterou_Ordenacao
        If TypeOf (e.Coluna) Is JaltaRioControls.JaltaRioDataGridColuna_Template Then
            Dim CT As JaltaRioControls.JaltaRioDataGridColuna_Template = CType(e.Coluna, JaltaRioControls.JaltaRioDataGridColuna_Template)
            Select Case e.SortMemberPath
                Case "Prod_Serv_Codigo_Ordenacao"
                    CT.CellTemplate = FindResource("Template_Prod_Serv_Destaque_Codigo")
                Case "Prod_Serv_Nome"
                    CT.CellTemplate = FindResource("Template_Prod_Serv_Destaque_Nome")
                Case "Codigo_Cor"
                    CT.CellTemplate = FindResource("Template_Cor_Destaque_Codigo")
                Case "Nome_Cor"
                    CT.CellTemplate = FindResource("Template_Cor_Destaque_Nome")
                Case "Codigo_Tamanho"
                    CT.CellTemplate = FindResource("Template_Tamanho_Destaque_Codigo")
                Case "Nome_Tamanho"
                    CT.CellTemplate = FindResource("Template_Tamanho_Destaque_Nome")
                Case "Codigo_Edicao"
                    CT.CellTemplate = FindResource("Template_Edicao_Destaque_Codigo")
                Case "Nome_Edicao"
                    CT.CellTemplate = FindResource("Template_Edicao_Destaque_Nome")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' F5 restarts the parent screen; F3 moves focus to the search box only while that box is
    ''' visible.
    ''' </summary>
    Private Sub UC_Consignacao_Itens_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.F5
                Tela_Pai.B_Recomecar_Click()
            Case Key.F3
                If Text_Pesquisa.IsVisible Then
                    Text_Pesquisa.Focus()
                End If
        End Select
    End Sub

    Private Sub Combo_Estou_Informando_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Combo_Estou_Informando.SelectionChanged
        Try
            If Tela_Pai Is Nothing Then
                Exit Sub
            End If
            If Tela_Pai.Controlador Is Nothing Then
                Exit Sub
            End If
            ' Reader settings are validated only when a reader entry type (above zero) is set; the
            ' two exits before this cover the time before the control sits in a screen with a
            ' controller.
            If Tela_Pai.Controlador.Tipo_Lancamento_Leitor > 0 Then
                Tela_Pai.Controlador.Validar_Configuracoes_Leitor()
            End If
        Catch ex As Exception
            ' On failure the choice is undone: with no previous selection the reader type goes
            ' back to 0 and the combo is cleared, otherwise the previous item is put back, which
            ' raises this handler again for that item.
            If e.RemovedItems.Count = 0 Then
                Tela_Pai.Controlador.Tipo_Lancamento_Leitor = 0
                Combo_Estou_Informando.SelectedItem = Nothing
            Else
                Combo_Estou_Informando.SelectedItem = e.RemovedItems.Item(0)
            End If
            Combo_Estou_Informando.Mensagem_Erro = ex.Message
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", ex.Message, , , , , Tamanhos_Dialogo_Modal.Pequeno, , Combo_Estou_Informando)
        End Try
    End Sub

    Private Sub DataGrid_Produtos_SelectionChanged() Handles DataGrid_Produtos.SelectionChanged
        ' A new grid row reloads the lookup fields from it.
        Pesquisar_Detalhes_Item_Selecionado()
    End Sub

#End Region

#Region " Informar_Teclado_Leitor "
    Private Sub Pesquisar_Detalhes_Item_Selecionado()


        ' A small busy indicator is shown around the load of the selected row.
        Dim ESP As New Espera_Circular_Pequena

        ESP.Mostrar()

        Carregar_Item_Lancamento_Atraves_Item_Selecionado()

        ESP.Ocultar()


    End Sub
    Private Sub Carregar_Item_Lancamento_Atraves_Item_Selecionado()
        ' Only for entry type 1 (the index Radio_Teclado selects) is the selected grid row turned
        ' into lookup text: serial and lot items fill their own box, edition and grade items
        ' extend the product code.
        If Tela_Pai.Controlador.Tipo_Lancamento = 1 Then

            Dim Cod As String = Tela_Pai.Controlador.Item_Selecionado.Prod_Serv_Codigo
            Select Case Ex_Enumeradores.Ler_Item(Of Tipos_Prod_Serv, String)(Tela_Pai.Controlador.Item_Selecionado.Prod_Serv_Tipo, False)
                Case Tipos_Prod_Serv.Serie
                    Busca_Serie.Text = Tela_Pai.Controlador.Item_Selecionado.Serie
                Case Tipos_Prod_Serv.Lote
                    Busca_Lote.Text = Tela_Pai.Controlador.Item_Selecionado.Lote
                Case Tipos_Prod_Serv.Edicao
                    ' The edition code is appended as five digits taken from the right: product
                    ' 123 with edition 7 gives "00000" & "7" = "000007", right 5 = "00007", so the
                    ' code becomes 12300007.
                    Cod = Tela_Pai.Controlador.Item_Selecionado.Prod_Serv_Codigo &
                    Right("00000" & Tela_Pai.Controlador.Item_Selecionado.Edicao_Codigo, 5)
                Case Tipos_Prod_Serv.Grade
                    ' Grade items append size and then colour, three digits each: product 123,
                    ' size 2, colour 15 gives 123 & 002 & 015 = 123002015.
                    Cod = Tela_Pai.Controlador.Item_Selecionado.Prod_Serv_Codigo &
                    Right("000" & Tela_Pai.Controlador.Item_Selecionado.Tamanhos_Codigo, 3) &
                   Right("000" & Tela_Pai.Controlador.Item_Selecionado.Cores_Codigo, 3)
            End Select
            Busca_Produto.Text = Cod
            ' Pushes the text to its binding source at once, so the product lookup loads the row
            ' without waiting for the binding's own update trigger.
            Busca_Produto.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        End If
    End Sub
    Private Sub Informar_Teclado_Leitor_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Informar_Teclado_Leitor.SelectionChanged
        DataGrid_Produtos.InvalidateVisual()


        If Tela_Pai Is Nothing = False Then
            ' The selected index is cast straight to the entry type, so indices 0, 1 and 2 map to
            ' the enum values in that order; the half-entered item is then cancelled so nothing
            ' carries over into the new mode.
            Tela_Pai.Controlador.Tipo_Lancamento = CType(Informar_Teclado_Leitor.SelectedIndex, enumTipo_Lancamento)
            B_Cancelar_Teclado_Click()
        End If
    End Sub
#End Region

#Region " Busca_Produto"
    Private Sub Busca_Produto_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Produto.Clicou_Lupa
        ' Opens the product consult with the typed text as starting filter.
        Detalhe_Prod_Serv_Lancamento.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Produtos - Consulta 2", Busca_Produto, Busca_Produto.Text)
    End Sub
    Private Sub Busca_Produto_Seta_Cima() Handles Busca_Produto.Seta_Cima
        ' A typed code is pushed to its binding first and searched only when that left no error on
        ' the field.
        If String.IsNullOrEmpty(Busca_Produto.Text) = False Then
            Busca_Produto.GetBindingExpression(TextBox.TextProperty).UpdateSource()
            If String.IsNullOrEmpty(Busca_Produto.Mensagem_Erro) Then
                Buscar_Prod_Serv()
            End If
        End If
        ' For a grade product ("G") with neither colour nor size chosen, or an edition product
        ' ("E") with no edition chosen, the matching picker opens so the variant can be picked.
        If (Detalhe_Prod_Serv_Lancamento.Linha_Detalhe.Tipo = "G" AndAlso
          (Detalhe_Prod_Serv_Lancamento.Linha_Detalhe.Ordem_Cor = 0 AndAlso
          Detalhe_Prod_Serv_Lancamento.Linha_Detalhe.Ordem_Tamanho = 0)) OrElse
          (Detalhe_Prod_Serv_Lancamento.Linha_Detalhe.Tipo = "E" AndAlso
          Detalhe_Prod_Serv_Lancamento.Linha_Detalhe.Ordem_Edicao = 0) Then

            'Abre busca de Edição - Grade de acordo com tipo
            Select Case Ex_Enumeradores.Ler_Item(Of Tipos_Prod_Serv, String)(Detalhe_Prod_Serv_Lancamento.Linha_Detalhe.Tipo, False)
                Case Tipos_Prod_Serv.Edicao
                    Detalhe_Prod_Serv_Lancamento.Busca_Edicao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, Busca_Produto)
                Case Tipos_Prod_Serv.Grade
                    Detalhe_Prod_Serv_Lancamento.Busca_Grade(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, Busca_Produto)
            End Select

        End If
    End Sub
    Private Sub B_OK_Click() Handles B_OK_Prod_Serv.Click
        Buscar_Prod_Serv()
    End Sub
    Private Sub Busca_Produto_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Busca_Produto.PreviewKeyDown, Busca_Serie.PreviewKeyDown, Busca_Lote.PreviewKeyDown
        ' Enter in the product, serial or lot box searches only in reader mode; in the other modes
        ' Enter is left alone here.
        If e.Key = Key.Enter AndAlso Tela_Pai.Controlador.Tipo_Lancamento = enumTipo_Lancamento.Leitor_Code_Pro Then
            Buscar_Prod_Serv()
        End If
    End Sub
    Private Sub Buscar_Prod_Serv()
        Try
            ' All three boxes are pushed first so the detail row, serial and lot hold what is on
            ' screen before anything is checked.
            Busca_Produto.GetBindingExpression(TextBox.TextProperty).UpdateSource()
            Busca_Serie.GetBindingExpression(TextBox.TextProperty).UpdateSource()
            Busca_Lote.GetBindingExpression(TextBox.TextProperty).UpdateSource()

            Tela_Pai.Controlador.Prod_Serv_Lancamento = _Detalhe_Prod_Serv_Lancamento.Linha_Detalhe

            ' An empty code or "0" means no product has been chosen.
            If String.IsNullOrEmpty(_Detalhe_Prod_Serv_Lancamento.Linha_Detalhe.Codigo) = True OrElse _Detalhe_Prod_Serv_Lancamento.Linha_Detalhe.Codigo = "0" Then
                Dialogo_Modal.Mostrar("Atenção", "O campo 'Produto' deve ser preenchido.", Busca_Produto)
                Busca_Produto.Mensagem_Erro = "O campo 'Produto' deve ser preenchido."
                Exit Sub
            End If

            ' Serial and lot products stop here and focus the missing field; VB's string = treats
            ' an unset Nothing value as equal to "", so that counts as missing too.
            If Tela_Pai.Controlador.Prod_Serv_Lancamento.Tipo = Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Serie) And Serie_Lancamento = "" Then
                Busca_Serie.Focus()
                Exit Sub
            End If
            If Tela_Pai.Controlador.Prod_Serv_Lancamento.Tipo = Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Lote) And Lote_Lancamento = "" Then
                Busca_Lote.Focus()
                Exit Sub
            End If
            ' Reader entry is refused once quantities were already moved for some product by other
            ' means.
            If Tela_Pai.Controlador.Movimentou_Produtos_Consignados_Antes_Utilizar_Leitor Then
                Dialogo_Modal.Mostrar("Atenção", "Existe movimentação lançada para pelo menos um produto. Finalize esse acerto em aberto ou clique em Recomeçar, antes de acertar os itens através do Leitor.", Busca_Produto)
                Exit Sub
            End If

            ' Switching to reader entry moves balances into the reader's column, so the user must
            ' agree first; "Não" is the default button and any answer other than "Sim" aborts.
            If Tela_Pai.Controlador.Trocou_Tipo_Lancamento_Leitor_Saldo Then
                If Dialogo_Modal.Mostrar("Atenção", "Ao utilizar esta opção todos os produtos terão seu Saldo automaticamente transformados em Venda / Devolução. Deseja continuar?", Busca_Produto, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , "Não") = "Sim" Then
                    Tela_Pai.Controlador.Transferir_Quantidade_Saldo_Coluna_Tipo_Lancamento_Leitor()
                Else
                    Exit Sub
                End If
            End If

            Try
                ' A serial or lot left over from another product type is cleared before the
                ' lookup, and both are cleared after it so the next entry starts blank.
                If _Detalhe_Prod_Serv_Lancamento.Linha_Detalhe.Tipo <> Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Serie) Then
                    Serie_Lancamento = ""
                End If
                If _Detalhe_Prod_Serv_Lancamento.Linha_Detalhe.Tipo <> Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Lote) Then
                    Lote_Lancamento = ""
                End If
                Tela_Pai.Controlador.Localiza_Prod_Serv_Lancamento(Serie_Lancamento, Lote_Lancamento)
                Tela_Pai.Controlador.Define_Item_Lancamento()
                Serie_Lancamento = ""
                Lote_Lancamento = ""
            Catch ex As S9_Excecao.Consignacao.Saldo_ErradoException
                ' A wrong-balance error selects and scrolls to the offending row; in reader mode
                ' it is rethrown to the outer handler, which shows a dialog, while in other modes
                ' it is shown on the product field and the method carries on.
                DataGrid_Produtos.SelectedItem = ex.Item
                DataGrid_Produtos.ScrollIntoView(ex.Item)
                If Tela_Pai.Controlador.Tipo_Lancamento = enumTipo_Lancamento.Leitor_Code_Pro Then
                    Throw ex
                Else
                    Busca_Produto.Mensagem_Erro = ex.Message
                End If
            Catch ex As Exception
                ' Other errors mark the product field outside reader mode and are always rethrown
                ' to the outer handler, which shows them in a dialog.
                If Tela_Pai.Controlador.Tipo_Lancamento <> enumTipo_Lancamento.Leitor_Code_Pro Then
                    Busca_Produto.Mensagem_Erro = ex.Message
                End If
                Throw ex
            End Try

            ' In reader mode each scan is applied at once: quantities are adjusted, the item is
            ' confirmed and reset, and focus returns to the product box for the next scan.
            If Tela_Pai.Controlador.Tipo_Lancamento = enumTipo_Lancamento.Leitor_Code_Pro Then
                Tela_Pai.Controlador.Alterar_Quantidades_Saldos_Leitor()
                B_Ok_Teclado_Click()
                Busca_Produto.Focus()
            End If
        Catch ex As S9_Excecao.Consignacao.Saldo_ErradoException
            DataGrid_Produtos.SelectedItem = ex.Item
            DataGrid_Produtos.ScrollIntoView(ex.Item)
            Dialogo_Modal.Mostrar("Atenção", ex.Message, Busca_Produto)
            Exit Sub
        Catch ex As Exception

            Dialogo_Modal.Mostrar("Atenção", ex.Message, Busca_Produto)
            Exit Sub
        End Try
    End Sub

#Region " Serie "

    ''' <summary>
    ''' The lupa of the serial number lists the serials consigned of the product being entered, the lupa of the lot
    ''' the lots of that product in the branch; the one chosen fills Serie_Lancamento or Lote_Lancamento.
    ''' </summary>
    Private Sub Serie_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs)
        ' Both lookups need a product with a nonzero Ordem; Nothing or 0 shows the same message as
        ' an empty product.
        Dim Produto = _Detalhe_Prod_Serv_Lancamento.Linha_Detalhe
        If Produto Is Nothing OrElse Produto.Ordem = 0 Then
            Dialogo_Modal.Mostrar("Atenção", "O campo 'Produto' deve ser preenchido.", Busca_Produto)
            Exit Sub
        End If
        Dim Ordem_Produto = Produto.Ordem
        If sender Is Busca_Serie Then
            ' The consigned serials of the product come as key/value pairs, turned into rows with
            ' the key as Ordem_Prod_Serv_Serie and the value as Serie.
            Dim Series = Tela_Pai.Controlador.Series_Consignadas(Ordem_Produto).Select(Function(S) New Consignacao_Itens_SerieDetalhe With {.Ordem_Prod_Serv_Serie = S.Key, .Serie = S.Value})
            _Tela_Pesquisa_Serie = New Tela_Busca_Basico_Objeto(Of Consignacao_Itens_SerieDetalhe)(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Séries - Busca", Series, {"Serie"}, {"Série"}, Busca_Serie, Busca_Serie)
        Else
            Dim Filial = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
            ' Lots are limited to rows of this product in the current branch.
            _Tela_Pesquisa_Lote = New Tela_Busca_Basicos(Of View_Prod_Serv_Lotes, View_Prod_Serv_Lotes)(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Lotes - Busca", Busca_Lote, Nothing, Busca_Lote.Text, Nothing,
                                                                                                          Function(L As View_Prod_Serv_Lotes) L.Ordem_Prod_Serv = Ordem_Produto AndAlso L.Ordem_Filial = Filial,
                                                                                                          {"Lote", "Data_Fabricacao", "Data_Validade", "Ordem", "Quantidade"}, "Lote", Nothing, Nothing, New Thickness(30, 25, 30, 25), Busca_Lote)
        End If
    End Sub

    Private Sub _Tela_Pesquisa_Serie_Selecionou_Entidade(ByVal Entidade_Selecionada As System.Collections.Generic.List(Of Consignacao_Itens_SerieDetalhe)) Handles _Tela_Pesquisa_Serie.Selecionou_Entidade
        ' Only the first selected row is used; an empty or Nothing list clears the serial.
        If Entidade_Selecionada Is Nothing = False AndAlso Entidade_Selecionada.Count > 0 Then
            Serie_Lancamento = Entidade_Selecionada.First.Serie
        Else
            Serie_Lancamento = ""
        End If
    End Sub
    Private Sub _Tela_Pesquisa_Serie_Fechou_Janela() Handles _Tela_Pesquisa_Serie.Fechou_Janela
        ' Closing the serial lookup window clears the serial.
        Serie_Lancamento = ""
    End Sub
    Private _Serie_Lancamento As String

#End Region

#Region " Lote "
    Private Sub _Tela_Pesquisa_Lote_Selecionou_Entidade(ByVal Entidade_Selecionada As System.Collections.Generic.List(Of View_Prod_Serv_Lotes)) Handles _Tela_Pesquisa_Lote.Selecionou_Entidade
        ' Only the first selected lot is used; an empty or Nothing list clears the lot.
        If Entidade_Selecionada Is Nothing = False AndAlso Entidade_Selecionada.Count > 0 Then
            Lote_Lancamento = Entidade_Selecionada.First.Lote
        Else
            Lote_Lancamento = ""
        End If
    End Sub
    Private Sub _Tela_Pesquisa_Lote_Fechou_Janela() Handles _Tela_Pesquisa_Lote.Fechou_Janela
        ' Closing the lot lookup window clears the lot.
        Lote_Lancamento = ""
    End Sub
    Private _Lote_Lancamento As String

#End Region

#End Region

#Region " Botões teclado"
    ''' <summary>
    ''' Resets the entry: product code to 0, serial and lot cleared and the controller's
    ''' half-entered item dropped; also called after a mode change and after a confirmed entry.
    ''' </summary>
    Private Sub B_Cancelar_Teclado_Click() Handles B_Cancelar_Teclado.Click
        Detalhe_Prod_Serv_Lancamento.Codigo = 0
        Lote_Lancamento = ""
        Serie_Lancamento = ""
        Tela_Pai.Controlador.Cancela_Item_Lancamento()
    End Sub

    Private Sub B_Ok_Teclado_Click() Handles B_Ok_Teclado.Click
        Try
            ' If confirming throws, the reset, the clearing of error messages and the log are all
            ' skipped and the error is shown, so the entered values stay on screen for correction.
            Tela_Pai.Controlador.Confirma_Item_Lancamento()
            B_Cancelar_Teclado_Click()
            Funcoes.Limpa_Mensagens_Erro(Me)
            ' The log entry carries the controller's Entrada_Saida.
            Tela_Pai.Grava_Log_V2(S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Lancamento_Por_Teclado_Acerto_Executado, "Aba Acerto lançou dados via teclado", Tela_Pai.Controlador.Entrada_Saida)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", ex.Message, , , , , Tamanhos_Dialogo_Modal.Pequeno, , Busca_Produto)
        End Try
    End Sub

#End Region

#Region " Botão busca"
    Private Sub B_Transforma_Em_Vendidos_Click(sender As Object, e As RoutedEventArgs) Handles B_Transforma_Em_Vendidos.Click
        ' Hands the items not yet informed to the controller to be turned into sales.
        Tela_Pai.Controlador.Transformar_Nao_Informados_Venda()
    End Sub
#End Region

#Region " Radio buttons "
    Private Sub Radio_Grade_Checked(sender As Object, e As RoutedEventArgs) Handles Radio_Grade.Checked
        ' Each radio sets the index of Informar_Teclado_Leitor (Radio_Grade 0, Radio_Teclado 1,
        ' Radio_Leitor 2), whose SelectionChanged handler then sets the controller's entry type.
        Informar_Teclado_Leitor.SelectedIndex = 0
    End Sub
    Private Sub Radio_Teclado_Checked(sender As Object, e As RoutedEventArgs) Handles Radio_Teclado.Checked
        Informar_Teclado_Leitor.SelectedIndex = 1
    End Sub
    Private Sub Radio_Leitor_Checked(sender As Object, e As RoutedEventArgs) Handles Radio_Leitor.Checked
        Informar_Teclado_Leitor.SelectedIndex = 2
    End Sub
#End Region

#End Region

#Region " Métodos"

#End Region

End Class

' Edits the DI record of the movement item bound through DataContext, along with its list of
' additions. A DirtyChecker is started on first load over Tela_Em_Si, and its DirtyChanged event
' enables the save button, which also gates the F2 shortcut. Saving calls Gravar_Linha on the DI
' controller, maps a required-field exception to the matching control, and restarts the checker.
' Leaving asks to confirm discarding changes, requires at least one addition, then hides the
' screen and raises Fechou_Tela. The supplier lookup resizes this screen before opening a search,
' and the selected supplier is written into Detalhe_Fornecedor.
#Region "Imports"

Imports System.ComponentModel
Imports System.Windows.Controls.Primitives
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Excecao.Excecoes
Imports S9_DirtyChecker

#End Region

Public Class Tela_Movimento_Verificar_Imposto_DI
#Region "Variáveis de Dirty_Checker"
    ''' <summary>
    ''' Created in the Loaded handler. The back and save handlers use it, and its DirtyChanged event
    ''' drives B_Gravar_DI.IsEnabled.
    ''' </summary>
    WithEvents _DChecker As DirtyChecker
#End Region
#Region "Objetos"
    ''' <summary>
    ''' Replaced with a new instance on every magnifier click; because it is declared WithEvents,
    ''' the Terminou_Pesquisa handler follows whichever instance is current.
    ''' </summary>
    WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
#End Region
#Region "Eventos"
    ''' <summary>
    ''' Raised only from the completion callback of Ocultar_Tela in the back action, so listeners
    ''' run after the screen has been hidden.
    ''' </summary>
    Public Event Fechou_Tela()

#End Region
#Region "Propriedades"

    Public ReadOnly Property Controlador_Item As Movimento_Item
        Get
            ' Returns DataContext as a Movimento_Item, and every handler reaches the DI controller
            ' through it, so DataContext must hold a Movimento_Item before any button or field is
            ' used.
            Return DataContext
        End Get
    End Property

#End Region
#Region "Funções Publicas"

#End Region
#Region "Funções Privadas"
#Region "Botões"

    Private Sub B_Adicionar_Adicoes_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Adicoes.Click

        ' The child screen gets this screen's same Movimento_Item, so the addition it edits
        ' belongs to the same DI controller.
        Dim nova_tela = New Tela_Movimento_Verificar_Imposto_DI_Adicao

        nova_tela.DataContext = Controlador_Item

        ' The blank addition row is created before the child screen is shown, so the child opens
        ' on that new row.
        Controlador_Item.Controlador_Prod_Serv_DI.Controlador_Prod_Serv_DI_Adicao.Nova_Linha()

        Exibir_Tela(nova_tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() nova_tela.Text_Numero_Adicao.Focus(), Nothing, True, Nothing)

        ' When the child screen closes, focus comes back to the add button so the user can add
        ' another addition straight away.
        AddHandler nova_tela.Fechou_Tela, Sub() B_Adicionar_Adicoes.Focus()

    End Sub

    Private Sub Tela_Movimento_Verificar_Imposto_DI_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front and reset in Case Else, so only F2 and Escape are consumed and
        ' every other key still reaches the focused control.
        e.Handled = True

        Select Case e.Key

            Case Key.F2

                ' F2 saves only while the save button is enabled, which the DirtyChanged handler
                ' ties to there being unsaved changes.
                If B_Gravar_DI.IsEnabled = True Then

                    B_Gravar_DI.Gravar(False)

                End If

            Case Key.Escape

                ' Escape runs the same path as clicking the back button, including the discard
                ' confirmation and the addition check.
                If B_Voltar_DI.IsEnabled = True Then

                    B_Voltar_DI_Click()

                End If

            Case Else
                e.Handled = False
        End Select

    End Sub

    ''' <summary>
    ''' Declared without parameters so the KeyDown handler can call it directly while it still
    ''' handles Click. The order matters: discard confirmation first, then the addition check, and
    ''' only then hiding.
    ''' </summary>
    Private Sub B_Voltar_DI_Click() Handles B_Voltar_DI.Click

        ' Confirma se o usuario quer realmente descartar as alterações não gravadas.
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Voltar_DI, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        ' A saved DI with no additions cannot be left; the dialog returns focus to the add button.
        If Existe_Adicao() = False Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "É preciso adicionar ao menos uma Adição. Favor Corrigir.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Adicionar_Adicoes, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)

    End Sub

    ''' <summary>
    ''' Returns True whenever the controller chain or its list is missing, or when the DI line is
    ''' not yet saved (Ordem is 0), so only a saved DI with an empty addition list returns False.
    ''' </summary>
    Private Function Existe_Adicao() As Boolean

        If Controlador_Item Is Nothing OrElse
            Controlador_Item.Controlador_Prod_Serv_DI Is Nothing OrElse
            Controlador_Item.Controlador_Prod_Serv_DI.Controlador_Prod_Serv_DI_Adicao Is Nothing OrElse
            Controlador_Item.Controlador_Prod_Serv_DI.Controlador_Prod_Serv_DI_Adicao.Lista Is Nothing Then
            Return True
        End If

        'Verifica se o item_nf não foi adicionado ainda
        If Controlador_Item.Controlador_Prod_Serv_DI.Linha.Ordem = 0 Then Return True

        ' Example: Ordem 7 with Lista.Count 0 returns False and blocks leaving, while Ordem 7 with
        ' Count 2 returns True.
        Dim Qtd_Adicao = Controlador_Item.Controlador_Prod_Serv_DI.Controlador_Prod_Serv_DI_Adicao.Lista.Count

        If Qtd_Adicao <= 0 Then Return False

        Return True

    End Function
#End Region
#Region "Eventos modificadores de tela"
    ''' <summary>
    ''' Carregada is a Static local, so it persists across later Loaded events of this instance;
    ''' when the screen is reloaded, the checker is not recreated and focus is not moved again.
    ''' </summary>
    Private Sub Tela_Movimento_Verificar_Imposto_DI_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Evento caso a pagina já tenha sido carregada, para ela nao pegar o foco ao voltar para ela

        Static Carregada As Boolean = False

        If Carregada = True Then Exit Sub

        ' set as travas.
        Carregada = True
        _DChecker = New DirtyChecker

        ' Scopes change tracking to the controls inside Tela_Em_Si.
        _DChecker.Container = Tela_Em_Si

        ' Start is called only after Container is set, so the values present at first load become
        ' the baseline.
        _DChecker.Start()

        Text_Numero_DI.Focus()

    End Sub

#End Region
#Region "Conexões banco"

    Private Sub B_Gravar_DI_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar_DI.Valida_Gravacao

        Dim Foco As Object

        ' Set to True first so every exception path reports an error; only the successful path
        ' below clears it.
        e.Ocorreu_Erro = True

        ' Moving focus to the save button fires LostFocus on the field being edited (for example
        ' Text_Numero_DI's lookup) before Gravar_Linha runs.
        B_Gravar_DI.Focus()


        Try


            'se nao tiver erro de validaçao, o processamento da gravaçao continua
            Controlador_Item.Controlador_Prod_Serv_DI.Gravar_Linha()

            ' chamar o botao voltar depois de gravar.
            e.Objeto_Foco = B_Voltar_DI

            e.Ocorreu_Erro = False

            ' Restarted after a successful save so the saved values become the checker's new
            ' baseline.
            _DChecker.Start()


        Catch ex_validacao As Validacao.Campo_Obrigatorio_Branco

            ' Default focus target when the exception names a field that none of the cases below
            ' match.
            Foco = B_Gravar_DI

            ' The field names are matched as exact strings, so a name with different text or
            ' accents falls through and keeps focus on the save button.
            Select Case ex_validacao.Nome_Campo

                Case "Número da DI"
                    Foco = Text_Numero_DI
                    Text_Numero_DI.Mensagem_Erro = ex_validacao.Message

                Case "Data da DI"
                    Foco = Data_Registro_DI
                    Data_Registro_DI.Mensagem_Erro = ex_validacao.Message


                Case "Fornecedor"
                    Foco = Text_Codigo_Fornec
                    Text_Codigo_Fornec.Mensagem_Erro = ex_validacao.Message

                Case "Local"
                    Foco = Text_Local_Desembaraco
                    Text_Local_Desembaraco.Mensagem_Erro = ex_validacao.Message

                Case "UF"
                    Foco = Combo_Estado
                    Combo_Estado.Mensagem_Erro = ex_validacao.Message

                Case "Data"
                    Foco = Data_Desembaraco
                    Data_Desembaraco.Mensagem_Erro = ex_validacao.Message

                Case "Via de Transporte"
                    Foco = Combo_Via_Transporte
                    Combo_Via_Transporte.Mensagem_Erro = ex_validacao.Message

                Case "Forma de Importação"
                    Foco = Combo_Forma_Importacao
                    Combo_Forma_Importacao.Mensagem_Erro = ex_validacao.Message

                Case "CNPJ Adquirente"
                    Foco = CNPJ_Adquirente
                    CNPJ_Adquirente.Mensagem_Erro = ex_validacao.Message

                Case "UF Adquirente"
                    Foco = Combo_Estado_Adquirinte
                    Combo_Estado_Adquirinte.Mensagem_Erro = ex_validacao.Message

            End Select

            ' The dialog hands focus to the control chosen above, which also shows the message
            ' through its Mensagem_Erro.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex_validacao.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Foco, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            ' Any other failure is shown as an error, and focus goes back to the save button.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Gravar_DI, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

#End Region
#Region "Botao adicionais"

    Private Sub B_Remover_Adicoes_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Adicoes.Click

        ' With nothing selected, only an informational dialog is shown and nothing is removed.
        If DataGrid_Adicoes.SelectedItems.Count = 0 Then
            Dim Dialogo1 As New Dialogo(Tela_Raiz, Tela_Em_Si, "Remover", "Selecione ao menos uma declaração para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Remover_Adicoes, False, "", True, False)
            Exit Sub
        End If

        Dim lista = New List(Of View_Movimento_Prod_Serv_DI_Adicao)

        ' Each selected row is cast to View_Movimento_Prod_Serv_DI_Adicao; a row of another type
        ' would throw here.
        lista.AddRange((From itens In DataGrid_Adicoes.SelectedItems
                        Let Entidade = CType(itens, View_Movimento_Prod_Serv_DI_Adicao)
                        Select Entidade))


        ' The selection is passed as the dialog's extra parameter and read back in the handler, so
        ' the rows removed are those selected when the prompt opened, even if the grid selection
        ' changes afterwards.
        Dim Dialogo_Sn As New Dialogo(Tela_Raiz, Tela_Em_Si, "Remover", "Deseja realmente remover do banco de dados a(s) declaracão(ões) selecionada(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Medio, lista, B_Remover_Adicoes, False, "", True, False)
        AddHandler Dialogo_Sn.Dialogo_Concluido, Sub(Dialogo_Mensagem As Dialogo, Parametros As Dialogo_Concluido_EventArgs)

                                                     ' Only the "Não" button stops here; any other button
                                                     ' selection goes on to the removal.
                                                     If Dialogo_Mensagem.Botao_Selecionado = "Não" Then Exit Sub

                                                     Dim lista_remover = CType(Parametros.Parametros_Adicionais, List(Of View_Movimento_Prod_Serv_DI_Adicao))

                                                     Try
                                                         ' Failures from the removal are shown in a dialog
                                                         ' with no focus target; the grid is left as the
                                                         ' controller leaves it.
                                                         Controlador_Item.Controlador_Prod_Serv_DI.Controlador_Prod_Serv_DI_Adicao.Remover_DI_Adicao(lista_remover)
                                                     Catch ex As Exception
                                                         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
                                                     End Try

                                                 End Sub

    End Sub
#End Region
#Region "Tela"

#End Region
#Region "Campo Fornecedor"
    ''' <summary>
    ''' Builds a new search screen on every magnifier click, offering three layouts and listing
    ''' recently accessed entries.
    ''' </summary>
    Private Sub Text_Codigo_Fornec_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Codigo_Fornec.Clicou_Lupa
        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(" - Busca",
                                                                                  {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                                                                                         "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                                         Ambiente.Versao_Shop.Todas, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Switching to another template turns photo searching on for the rest of this search.
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template, Sub() _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True

        ' Photos are searched at the start only when the initial layout is Busca_Completa_CliFor.
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro

            ' The filter is cleared first, so only the flags set below apply: suppliers only, and
            ' only active ones.
            .Limpar_Propriedades()

            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Funcionario = False
            .Tipo_Cliente = False

            .Tipo_Fornecedor = True

            ' Lista somente ativos
            .Ativo = True

            'Pra ficar menos doloroso o scroll
            .Registros_Pagina = 3

        End With

        ' Reseta o tamanho mínimo de altura e largura.
        _Pesquisa_Fornecedor_Cliente.MinHeight = 532
        ' These minimum sizes are the target this screen grows to before the search is shown.
        _Pesquisa_Fornecedor_Cliente.MinWidth = 908

        Dim Tela As FrameworkElement = Me

        ' pega a altura e largura disponível
        Animar_Altura(Tela, Tela.ActualHeight, _Pesquisa_Fornecedor_Cliente.Altura_Minima, Nothing, 100, 0, Sub() Tela.Height = _Pesquisa_Fornecedor_Cliente.Altura_Minima, False)
        Animar_Largura(Tela, Tela.ActualWidth, _Pesquisa_Fornecedor_Cliente.Largura_Minima, Nothing, 100, 0,
                       Sub()
                           _Pesquisa_Fornecedor_Cliente.Opacity = 0
                           _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Local_Desembaraco, "", New Thickness(30, 25, 30, 25), Nothing, False, True, True, True, True)
                           JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Fornecedor_Cliente, 100, 0, Nothing, True)
                           Tela.Width = _Pesquisa_Fornecedor_Cliente.Largura_Minima
                       End Sub, False)

    End Sub


    ''' <summary>
    ''' Leaving the DI number field triggers a lookup by that number on the DI controller.
    ''' </summary>
    Private Sub Text_Numero_DI_LostFocus(sender As Object, e As RoutedEventArgs) Handles Text_Numero_DI.LostFocus

        Controlador_Item.Controlador_Prod_Serv_DI.Acha1_DI_Numero()

    End Sub

    Private Sub Text_Numero_DI_PreviewTextInput1(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Text_Numero_DI.PreviewTextInput

        ' When Funcoes.Verifica_Tecla_Integer returns an empty string for the typed text, the
        ' input is swallowed, so only text that helper accepts reaches the box.
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then e.Handled = True


    End Sub

    Private Sub _Pesquisa_Fornecedor_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa

        Dim Tela As FrameworkElement = Me

        ' Shrinks the screen back to its own MinHeight and MinWidth, whether or not a supplier was
        ' chosen.
        Animar_Altura(Tela, Tela.ActualHeight, Me.MinHeight, Nothing, 100, 0, Sub() Tela.Height = Me.MinHeight, True)
        Animar_Largura(Tela, Tela.ActualWidth, Me.MinWidth, Nothing, 100, 0, Sub() Tela.Width = Me.MinWidth, True)

        ' The code is cleared only when a supplier was selected, so cancelling or selecting
        ' nothing keeps the current supplier.
        If Cancelado = False AndAlso Entidade_Selecionada IsNot Nothing Then Controlador_Item.Controlador_Prod_Serv_DI.Detalhe_Fornecedor.Valor_Chave = ""

        ' A null selection leaves the supplier as it is; a cancelled search with a non-null
        ' selection also changes nothing.
        If Entidade_Selecionada Is Nothing Then Exit Sub

        If Cancelado = True Then

        Else

            ' The search returns a Cli_For_Movimento, which is converted to Cli_For to read Ordem,
            ' Codigo and Nome.
            Dim Fornecedor = CType(Entidade_Selecionada, Cli_For)

            ' Ordem goes to Valor_Salvar, Codigo to Valor_Chave and Nome to Valor_Detalhe, with
            ' Desabilita_Buscas set to True only while these three writes happen.
            Controlador_Item.Controlador_Prod_Serv_DI.Detalhe_Fornecedor.Desabilita_Buscas = True

            Controlador_Item.Controlador_Prod_Serv_DI.Detalhe_Fornecedor.Valor_Salvar = Fornecedor.Ordem
            Controlador_Item.Controlador_Prod_Serv_DI.Detalhe_Fornecedor.Valor_Chave = Fornecedor.Codigo
            Controlador_Item.Controlador_Prod_Serv_DI.Detalhe_Fornecedor.Valor_Detalhe = Fornecedor.Nome

            Controlador_Item.Controlador_Prod_Serv_DI.Detalhe_Fornecedor.Desabilita_Buscas = False

        End If

    End Sub

#End Region

#Region "Datagrid"
    ''' <summary>
    ''' When the Fabricante column is sorted by Fabricantes_Codigo, the cells switch to the template
    ''' that highlights the code; sorting by any other member switches them to the name template.
    ''' Other columns, and columns that are not template columns, are ignored.
    ''' </summary>
    Private Sub DataGrid_Adicoes_Alterou_Ordenacao(sender As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_Adicoes.Alterou_Ordenacao

        Dim Coluna = TryCast(e.Coluna, JaltaRioDataGridColuna_Template)

        If Coluna Is Nothing Then Exit Sub

        Dim cabecalho = Coluna.Header

        Select Case cabecalho

            Case "Fabricante"

                If e.SortMemberPath = "Fabricantes_Codigo" Then
                    Coluna.CellTemplate = FindResource("Template_Fabricante_Destaque_Codigo")
                Else
                    Coluna.CellTemplate = FindResource("Template_Fabricante_Destaque_Nome")
                End If

        End Select

    End Sub

#End Region


#End Region
#Region "Eventos de Dirty_Checker"

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The save button is enabled exactly while the checker reports unsaved changes.
        B_Gravar_DI.IsEnabled = _DChecker.IsDirty
    End Sub
#End Region
#Region "Construtores"

    ''' <summary>
    ''' InitializeComponent must run before any named control is used; the checker is set up later,
    ''' in Loaded.
    ''' </summary>
    Public Sub New()

        ' Esta chamada é exigida pelo Windows Form Designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub
#End Region

End Class

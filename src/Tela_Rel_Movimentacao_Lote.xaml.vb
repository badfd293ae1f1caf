' A WPF screen that collects a product and one of its lots and then prints a lot-movement report.
' The product comes from a search window limited to lot-controlled items. The lot comes from a
' second search limited to that product and the current branch. Both searches write their choices
' into the Controlador, which is also the DataContext. Printing starts the Controlador's search
' behind a wait overlay, and the Pesquisa_Concluida handler opens the reports and hides the
' overlay. Order matters: the lot search and typing in the lot field are both refused until a
' product has been chosen.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Classes.Classe_Enumeradores
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Ambiente.Ambiente

Public Class Tela_Rel_Movimentacao_Lote
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Shared by the bindings, the search callbacks and the print path; the product and lot choices
    ''' live in its Detalhe_Prod_Serv and Detalhe_Prod_Serv_Lote.
    ''' </summary>
    Property Controlador As New Classe_Movimentacao_Lote_Relatorio
    Private WithEvents _Pesquisa_Produto As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)
    ''' <summary>
    ''' One overlay instance is shown by the print click and hidden either by the completion handler
    ''' or by the click's error branches.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular
    ''' <summary>
    ''' Rebuilt on every lot search; the Adiciona_Filtro handler reads its checkbox.
    ''' </summary>
    Private _UC_Filtro_Busca As UC_Detalhe_Prod_Serv_Lote_Filtro_Busca
    Private WithEvents _Tela_Pesquisa_Lote As Tela_Busca_Basicos(Of View_Prod_Serv_Lotes, View_Prod_Serv_Lotes)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Controlador

        ' The success path of the print click never hides the overlay itself, so this handler is
        ' what closes it once the search finishes.
        AddHandler Controlador.Pesquisa_Concluida, Sub()
                                                       Controlador.Abrir_Relatorios()
                                                       Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
                                                   End Sub
    End Sub

    Private Sub btnImprimir_Click() Handles BtnImprimir.Click
        'Busca controle do problema
        Dim Controle As Control = Nothing

        Funcoes.Limpa_Mensagens_Erro(Me)

        If Not Seguranca.Habilita_Corporate Then
            ' When Habilita_Corporate is false, the user sees a notice and the button is
            ' re-enabled, and no search or log entry happens.
            Dim D As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Este relatório é exclusivo das versões Corporate/Corporate Plus.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, BtnImprimir, False, "", True, False)
            BtnImprimir.IsEnabled = True
            Exit Sub
        Else
            Controle = BtnImprimir
        End If

        Try
            ' The overlay is shown before the search starts; every exit path below must hide it
            ' again.
            Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, Nothing, Nothing, True, Nothing)

            Controlador.Pesquisar_Vendas()

            Dim msg As String
            ' The log text includes the readable name of the report type currently chosen in the
            ' Controlador.
            msg = String.Concat("Imprimiu relatório - ", Ler_Nome(Controlador.Tipo_Relatorio))
            Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Comercial, Util.Log.Enum.Telas.Rel_Produto_Movimetacao_Um_Lote, Util.Log.Enum.Acao_INTERMEDIARIO.Consulta, msg)

        Catch Ex As Validacao.Campo_Obrigatorio_Branco

            Dim Erro As Validacao.Campo_Obrigatorio_Branco = Ex
            Dim Mensagem As String = Erro.Message

            ' The reported field name picks which input gets the inline error and the focus after
            ' the dialog closes. Any other name leaves Controle as BtnImprimir.
            Select Case Erro.Nome_Campo
                Case "Produto"
                    Controle = Busca_Produto
                    Busca_Produto.Mensagem_Erro = Erro.Message
                Case "Lote"
                    Controle = Informa_Lota
                    Informa_Lota.Mensagem_Erro = Erro.Message
                Case Else

            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, Sub() Controle.Focus(), "", TextAlignment.Center, False, True, False)

            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)

        Catch ex As Exception

            ' Unexpected errors are shown as-is and focus returns to the print button.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)

            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
        End Try
    End Sub

    Private Sub Busca_Produto_Clicou_Lupa(sender As System.Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Produto.Clicou_Lupa
        ' A fresh product search window is built on each lens click, replacing any earlier one
        ' held by the WithEvents field.
        _Pesquisa_Produto = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)(
           "Produtos - Busca",
           {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"},
           "Estilo_Expander_Busca_Movimento",
           "Estilo_Borda_Externa_Movimento",
           "Nome",
           New Tela_ProdServ_Busca_Filtro,
           Nothing,
           Nothing,
           False,
           False,
           New UC_ProdServ_Filtro_Texto_Adicional,
           "",
           "Últimos Acessados",
           Nothing,
           True,
           Nothing,
           False,
           Versao_Shop.Todas,
           New Classe_ProdServ(False, False),
           Nothing,
           Nothing,
           "",
           Nothing
       )

        ' The filter is reset first so that only the lot flag remains true, which limits the
        ' results to lot-controlled products.
        _Pesquisa_Produto.Controlador.Controlador_Filtro.Limpar_Propriedades()

        With _Pesquisa_Produto.Controlador.Controlador_Filtro
            .Tipo_Grade = False
            .Tipo_Normal = False
            .Tipo_Edicao = False
            .Tipo_Lote = True
            .Tipo_Servico = False
            .Tipo_Serie = False
        End With

        Dim Janela As Window = Janela_Responsavel
        Dim Host As FrameworkElement = Me

        ' The height and width animations start together, each taking 100. The height callback
        ' fixes the final height and, inside a host window, sets the window width.
        Animar_Altura(Host, Host.ActualHeight, _Pesquisa_Produto.Altura_Minima, Nothing, 100, 0,
                      Sub()
                          Host.Height = _Pesquisa_Produto.Altura_Minima
                          If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then Janela.Width = _Pesquisa_Produto.Largura_Minima
                      End Sub, False)

        Animar_Largura(Host, Host.ActualWidth, _Pesquisa_Produto.Largura_Minima, Nothing, 100, 0,
                       Sub()
                           ' The search is opened invisible and then faded in, so it appears only
                           ' after the screen has reached the search's minimum size. The current
                           ' product text is passed as the initial search term.
                           _Pesquisa_Produto.Opacity = 0
                           _Pesquisa_Produto.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Informa_Lota, Busca_Produto.Text, New Thickness(10, 40, 10, 40), Busca_Produto, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                           Extensoes_Opacidade.Exibir(_Pesquisa_Produto, 100, 0, Nothing, True)
                           Host.Width = _Pesquisa_Produto.Largura_Minima
                           If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then Janela.Height = _Pesquisa_Produto.Altura_Minima
                       End Sub, False)

    End Sub

    Private Sub Tela_Movimentacao_Produtos_Relatorio_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Every key starts as handled, and keys this screen does not use are released again below
        ' so they reach the focused control.
        e.Handled = True

        Dim Ctrl_Pressionado As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Select Case e.Key

            Case Key.P
                ' Ctrl+P runs the same path as the button, but only while the button is enabled. A
                ' plain P is released so it can still be typed.
                If Ctrl_Pressionado Then
                    If BtnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False

        End Select
    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Marking the double-click handled stops it from being routed any further on the title
        ' buttons.
        e.Handled = True
    End Sub

    Private Sub Tela_Movimentacao_Produtos_Relatorio_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The Static local keeps its value between Loaded events, so focus is moved to the first
        ' focusable child only on the first load and not each time the screen is reattached.
        Static _Focando As Boolean = False

        If Not _Focando Then
            _Focando = True
            Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        End If
    End Sub

    Private Sub Informa_Lota_Clicou_Lupa(sender As System.Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Informa_Lota.Clicou_Lupa

        ' A product must be chosen first, because its saved value is what limits the lot list.
        If Controlador.Detalhe_Prod_Serv.Valor_Salvar = 0 Then
            Busca_Produto.Mensagem_Erro = "O campo 'Produto' deve ser preenchido."
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O campo 'Produto' deve ser preenchido.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Nothing, Sub() Busca_Produto.Focus(), "", TextAlignment.Center, False, True, False)

        Else

            Dim Lote As New JaltaRioControls.JaltaRioDataGridColuna_Texto With {
             .IsReadOnly = True,
             .Header = "Lote",
             .MinWidth = 100,
             .Binding = New Binding("Lote"),
             .ClipboardContentBinding = New Binding("Lote"),
             .CanUserSort = True,
             .SortMemberPath = "Lote"
          }

            Dim Data_Fabricacao As New JaltaRioControls.JaltaRioDataGridColuna_DataHora With {
             .IsReadOnly = True,
             .Header = "Fabricação",
             .MinWidth = 80,
             .Binding = New Binding("Data_Fabricacao"),
             .ClipboardContentBinding = New Binding("Data_Fabricacao"),
             .CanUserSort = True,
             .SortMemberPath = "Data_Fabricacao"
          }

            Dim Data_Validade As New JaltaRioControls.JaltaRioDataGridColuna_DataHora With {
             .IsReadOnly = True,
             .Header = "Validade",
             .MinWidth = 80,
             .Binding = New Binding("Data_Validade"),
             .ClipboardContentBinding = New Binding("Data_Validade"),
             .CanUserSort = True,
             .SortMemberPath = "Data_Validade"
          }

            Dim Quantidade As New JaltaRioControls.JaltaRioDataGridColuna_Numerica With {
             .IsReadOnly = True,
             .Header = "Quantidade",
             .MinWidth = 80,
             .Binding = New Binding("Quantidade"),
             .ClipboardContentBinding = New Binding("Quantidade"),
             .CanUserSort = True,
             .SortMemberPath = "Quantidade"
          }

            ' The product's saved value is copied into a local Integer, so the lambda compares
            ' against a fixed number instead of reading the Controlador later.
            Dim SelectedOrder As Integer = CInt(Controlador.Detalhe_Prod_Serv.Valor_Salvar)

            _UC_Filtro_Busca = New UC_Detalhe_Prod_Serv_Lote_Filtro_Busca

            _Tela_Pesquisa_Lote = New S9_Utilitarios_Dados.Tela_Busca_Basicos(Of View_Prod_Serv_Lotes, View_Prod_Serv_Lotes)(
                Tela_Raiz,
                Tela_Em_Si,
                "Lotes - Busca",
                Combo_Layout,
                Nothing,
                "",
                Nothing,
                Function(F) F.Ordem_Prod_Serv = SelectedOrder And F.Ordem_Filial = CType(Filial_Atual.Instancia, S9_Classe_Dados.Filiais).Ordem,
                {"Lote", "Data_Fabricacao", "Data_Validade", "Ordem", "Quantidade"},
                "Lote",
                Nothing,
                Nothing,
                New Thickness(60, 40, 60, 40),
                Informa_Lota,
                False,
                False,
                {Lote, Data_Fabricacao, Data_Validade, Quantidade},
                Nothing,
                Estilo_Borda_Fundo_Modulos.Movimento,
                0,
                True,
                True,
                True,
                "",
                _UC_Filtro_Busca,
                S9DbContext.Modelo_Base.Sqlite,
                Nothing
            )

            ' Hides the option to clear the saved layout in the lot list.
            _Tela_Pesquisa_Lote.Lista_Cadastrados.Nao_Mostrar_Limpar_Layout_Disponivel = True

        End If

    End Sub

    Private Sub _Tela_Pesquisa_Adiciona_Filtro(e As Tela_Busca_Basica_Adiciona_FiltroEventArgs(Of View_Prod_Serv_Lotes)) Handles _Tela_Pesquisa_Lote.Adiciona_Filtro

        ' IsChecked is a nullable Boolean; an unset value counts as false here, so lots at zero
        ' quantity stay in the list.
        If _UC_Filtro_Busca.CheckBox_Somente_Com_Estoque.IsChecked Then
            ' When the box is checked, only lots with a positive quantity are returned.
            e.Filtro = Function(L) L.Quantidade > 0
        End If

    End Sub

    ''' <summary>
    ''' Only the first selected lot is used. Its Ordem becomes the saved value and its Lote text
    ''' becomes the key shown to the user.
    ''' </summary>
    Private Sub _Tela_Pesquisa_Lote_Selecionou_Entidade(Entidades_Selecionada As System.Collections.Generic.List(Of S9_Classe_Dados.View_Prod_Serv_Lotes)) Handles _Tela_Pesquisa_Lote.Selecionou_Entidade

        If Entidades_Selecionada Is Nothing Then Exit Sub
        If Entidades_Selecionada.Count = 0 Then Exit Sub

        Dim Detalhe = Entidades_Selecionada.FirstOrDefault

        If Detalhe Is Nothing Then Exit Sub

        Controlador.Detalhe_Prod_Serv_Lote.Valor_Salvar = Detalhe.Ordem
        Controlador.Detalhe_Prod_Serv_Lote.Valor_Chave = Detalhe.Lote

    End Sub

    Private Sub Informa_Lota_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Informa_Lota.PreviewTextInput
        ' Unlike the lens check, this check also treats a missing product value as "no product".
        ' Marking the event handled discards the typed character.
        If Controlador.Detalhe_Prod_Serv.Valor_Salvar Is Nothing OrElse Controlador.Detalhe_Prod_Serv.Valor_Salvar = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Preencha o produto primeiro.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Media, Nothing, Busca_Produto, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
        End If
    End Sub

    Private Sub _Pesquisa_Produto_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv_Busca) Handles _Pesquisa_Produto.Terminou_Pesquisa
        Dim tempo As Decimal = 100
        Dim Window As Window = Janela_Responsavel
        Dim Element As FrameworkElement = Me

        ' The screen goes back to Tela_Raiz's minimum size whether the search was cancelled or
        ' not, so the size always returns after the product search closes.
        Animar_Altura(Element, Element.ActualHeight, Me.Tela_Raiz.MinHeight, Nothing, tempo, 0, Sub() Element.Height = Tela_Raiz.MinHeight, True)
        Animar_Largura(Element, Element.ActualWidth, Me.Tela_Raiz.MinWidth, Nothing, tempo, 0, Sub() Element.Width = Tela_Raiz.MinWidth, True)

        If Cancelado Then Exit Sub

        If Entidade_Selecionada Is Nothing Then Exit Sub

        ' All three product values are written while Desabilita_Buscas is raised, and the flag is
        ' cleared afterwards. Ordem becomes the saved value, Codigo the key and Nome the
        ' description.
        Controlador.Detalhe_Prod_Serv.Desabilita_Buscas = True
        Controlador.Detalhe_Prod_Serv.Valor_Salvar = Entidade_Selecionada.Ordem
        Controlador.Detalhe_Prod_Serv.Valor_Chave = Entidade_Selecionada.Codigo
        Controlador.Detalhe_Prod_Serv.Valor_Detalhe = Entidade_Selecionada.Nome
        Controlador.Detalhe_Prod_Serv.Desabilita_Buscas = False
    End Sub

End Class

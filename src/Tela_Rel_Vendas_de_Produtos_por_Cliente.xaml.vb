' A WPF screen that gathers the filters for a sales report and hands them to a report controller,
' which serves as its DataContext. Most lookup buttons hand the search to a detail object on the
' controller. The supplier and product lookups instead build a fresh simple-search screen on each
' click and copy the chosen entity's code, name and order back into the matching detail. Printing
' checks the Corporate gate, then calls Pesquisar_Vendas and maps validation exceptions to the
' field at fault. The controller's Pesquisa_Concluida event then shows a circular wait screen and
' opens the report on the dispatcher.
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports S9_Ambiente.Ambiente
Imports S9_Classes
Imports S9_Utilitarios_Dados.Tipo_Detalhe_Sub_Tabela
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Animacoes
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading

Public Class Tela_Rel_Vendas_De_Produtos_Por_Cliente

    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Shadows hides the base screen's Controlador. WithEvents lets the Pesquisa_Concluida handler
    ''' bind to it. It is created with the field, so it already exists when Loaded assigns it as
    ''' DataContext.
    ''' </summary>
    Public Shadows WithEvents Controlador As New Classe_Vendas_De_Produtos_Por_Cliente_Relatorio

#Region "Variaveis"
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on the Terminou_Pesquisa handler follows each new
    ''' instance that the supplier lookup assigns here. Alterou_Template, by contrast, is wired by
    ''' hand on every click.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' This field has no Handles clause. Its Terminou_Pesquisa event is wired with AddHandler to
    ''' OnProductSelected each time a new instance is built.
    ''' </summary>
    Private WithEvents _Pesquisa_Produto As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)
    Private Tempo As Decimal = 100
#End Region

#Region "Construtor"

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Tela_Rel_Ultima_Compra_Produtos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' WPF can raise Loaded more than once, for example when the element is re-attached to the
        ' tree. The Static flag keeps focus and DataContext setup to the first time.
        Static _isLoaded As Boolean = False

        If _isLoaded Then Exit Sub
        _isLoaded = True

        Text_Filial.Focus()

        Me.DataContext = Controlador

    End Sub

#Region "Buscas"

    ''' <summary>
    ''' Each detail lookup passes a dialog title, the textbox that owns the result, and the
    ''' textbox's current text as the initial search. The remaining arguments are Nothing.
    ''' </summary>
    Private Sub Text_Filial_Clicou_Lupa(sender As System.Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa

        With Controlador.Detalhe_Filial
            .Selecionar(Tela_Raiz, Tela_Em_Si,
                       "Filiais - Busca", Text_Filial, Nothing,
                       Text_Filial.Text, Nothing)
        End With

    End Sub

    Private Sub Text_Fabricante_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Fabricante.Clicou_Lupa

        With Controlador.Detalhe_Fabricante
            .Selecionar(Tela_Raiz, Tela_Em_Si,
                       "Fabricantes - Busca", Text_Fabricante, Nothing,
                       Text_Fabricante.Text, Nothing)
        End With

    End Sub

    Private Sub Text_Classe_Clicou_Lupa(sender As System.Object, e As Clicou_LupaEventArgs) Handles Text_Classe.Clicou_Lupa
        With Controlador.Detalhe_Classe
            .Selecionar(Tela_Raiz, Tela_Em_Si,
                       "Classes - Busca", Text_Classe, Nothing,
                       Text_Classe.Text, Nothing)
        End With
    End Sub

    Private Sub Text_Subclasse_Clicou_Lupa(sender As System.Object, e As Clicou_LupaEventArgs) Handles Text_Subclasse.Clicou_Lupa
        With Controlador.Detalhe_SubClasse
            .Selecionar(Tela_Raiz, Tela_Em_Si,
                       "Subclasses - Busca", Text_Subclasse, Nothing,
                       Text_Subclasse.Text, Nothing)
        End With
    End Sub

    Private Sub Text_Grupo_Clicou_Lupa(sender As System.Object, e As Clicou_LupaEventArgs) Handles Text_Grupo.Clicou_Lupa
        With Controlador.Detalhe_Grupo
            .Selecionar(Tela_Raiz, Tela_Em_Si,
                       "Grupos - Busca", Text_Grupo, Nothing,
                       Text_Grupo.Text, Nothing)
        End With
    End Sub

    Private Sub Text_Familia_Clicou_Lupa(sender As System.Object, e As Clicou_LupaEventArgs) Handles Text_Familia.Clicou_Lupa
        With Controlador.Detalhe_Familia
            .Selecionar(Tela_Raiz, Tela_Em_Si,
                       "Famílias - Busca", Text_Familia, Nothing,
                       Text_Familia.Text, Nothing)
        End With
    End Sub

    ''' <summary>
    ''' The dialog title comes from the controller's Pesquisa1 value, so the caption follows
    ''' whatever label that field carries. The same applies to Pesquisa2 and Pesquisa3.
    ''' </summary>
    Private Sub Text_Pesquisa1_Clicou_Lupa(sender As System.Object, e As Clicou_LupaEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
        With Controlador.Detalhe_Pesquisa1
            .Selecionar(Tela_Raiz, Tela_Em_Si,
                       Controlador.Pesquisa1 & " - Busca", Text_Pesquisa1, Nothing,
                       Text_Pesquisa1.Text, Nothing)
        End With
    End Sub

    Private Sub Text_Pesquisa2_Clicou_Lupa(sender As System.Object, e As Clicou_LupaEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
        With Controlador.Detalhe_Pesquisa2
            .Selecionar(Tela_Raiz, Tela_Em_Si,
                       Controlador.Pesquisa2 & " - Busca", Text_Pesquisa2, Nothing,
                       Text_Pesquisa2.Text, Nothing)
        End With
    End Sub

    Private Sub Text_Pesquisa3_Clicou_Lupa(sender As System.Object, e As Clicou_LupaEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
        With Controlador.Detalhe_Pesquisa3
            .Selecionar(Tela_Raiz, Tela_Em_Si,
                       Controlador.Pesquisa3 & " - Busca", Text_Pesquisa3, Nothing,
                       Text_Pesquisa3.Text, Nothing)
        End With
    End Sub

#Region "Fornecedor"

    Private Sub Text_Fornecedor_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa

        ' A new search screen is built on every click. It offers three layouts for the user to
        ' switch between.
        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For) _
                                              ("Fornecedores - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                               "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                                               "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "",
                                               "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.Padrao,
                                               New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Each new instance gets its own handler. The previous instance is replaced in the field,
        ' not unwired.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, AddressOf OnTemplateChanged

        With _Pesquisa_Fornecedor
            ' Photos are searched only when the search opens in the complete layout.
            ' OnTemplateChanged keeps this flag in step when the user later switches layout.
            .Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor"

            With .Controlador.Controlador_Filtro

                .Limpar_Propriedades()
                .Tipo_Cliente = False
                .Tipo_Comissionado = False
                .Tipo_Outros = False
                .Tipo_Revendedor = False

                .Tipo_Fornecedor = True
                .Tipo_Funcionario = False
                .Todos_Ativo_Inativo = False
                .Ativo = True

                .Registros_Pagina = 3

            End With

        End With

        Dim Janela As Window = Janela_Responsavel
        Dim AnimatedElement As FrameworkElement = Me

        ' The screen shrinks to the search's minimum size, height first. The window itself is
        ' resized only when it is a JaltaRioJanela_Host.
        Animar_Altura(AnimatedElement, CInt(AnimatedElement.ActualHeight), CInt(_Pesquisa_Fornecedor.Altura_Minima), Nothing, 100, 0,
                      Sub()
                          AnimatedElement.Height = _Pesquisa_Fornecedor.Altura_Minima
                          If TypeOf Janela Is JaltaRioJanela_Host Then
                              Janela.Width = _Pesquisa_Fornecedor.Largura_Minima
                          End If
                      End Sub, False)

        ' The search itself is opened only in the width animation's completion callback, once the
        ' screen has shrunk.
        Animar_Largura(AnimatedElement, CInt(AnimatedElement.ActualWidth), CInt(_Pesquisa_Fornecedor.Largura_Minima), Nothing, 100, 0,
                       Sub()
                           ' Opacity is zeroed before opening so that Exibir can fade the search
                           ' in over 100 instead of it popping up.
                           _Pesquisa_Fornecedor.Opacity = 0

                           ' Text_Produto is passed in the position where the product search
                           ' passes Dtp_Inicial, the field that follows each lookup on this form.
                           _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Raiz, Tela_Em_Si,
                                                              Text_Produto, Text_Fornecedor.Text, New Thickness(30, 40, 30, 40), Text_Fornecedor,
                                                              False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)

                           JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Fornecedor, 100, 0, Nothing, True)

                           AnimatedElement.Width = _Pesquisa_Fornecedor.Largura_Minima
                           If TypeOf Janela Is JaltaRioJanela_Host Then
                               Janela.Height = _Pesquisa_Fornecedor.Altura_Minima
                           End If
                       End Sub, False)

    End Sub

    Private Sub OnTemplateChanged(send As Object, Nome_Template As String)
        ' Runs on every layout switch: switching to "Busca_Completa_CliFor" turns photo searching
        ' on, and any other layout turns it off.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        ' The screen is restored to Tela_Raiz's minimum size whatever the outcome, before the
        ' selection is examined.
        Dim AnimatedElement As FrameworkElement = Me

        Animar_Altura(AnimatedElement, CInt(AnimatedElement.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0,
                      Sub() AnimatedElement.Height = Tela_Raiz.MinHeight, True)

        Animar_Largura(AnimatedElement, CInt(AnimatedElement.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0,
                       Sub() AnimatedElement.Width = Tela_Raiz.MinWidth, True)

        With Controlador.Detalhe_Fornecedor

            ' The key is cleared before the checks. If the user cancels or selects nothing, the
            ' supplier filter is left empty, not holding the earlier choice.
            .Valor_Chave = ""

            If Entidade_Selecionada Is Nothing Then Exit Sub

            If Cancelado Then
                Exit Sub
            End If

            ' Cli_For_Movimento is cast to Cli_For to read Codigo, Nome and Ordem. Codigo becomes
            ' the key, Nome the shown text, and Ordem the stored value.
            .Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
            .Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome
            .Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem

        End With

    End Sub

#End Region

#Region "Produtos"

    Private Sub TextBox_Produto_Codigo_Clicou_Lupa(ByVal sender As System.Object, ByVal e As Clicou_LupaEventArgs) Handles Text_Produto.Clicou_Lupa

        ' Unlike the supplier lookup, this search has a single layout and no resize animation.
        _Pesquisa_Produto = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ) _
                                      ("Produtos - Busca", {"Busca_Simples_ProdServ"},
                                       "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                                       "Nome", New Tela_ProdServ_Busca_Filtro, Nothing, Nothing, False, False,
                                       New UC_ProdServ_Filtro_Texto_Adicional, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                       Versao_Shop.Padrao, New Classe_ProdServ(False, False), Nothing, Nothing, "", Nothing)

        ' After clearing, every product type flag is turned on, so no product kind is filtered
        ' out.
        With _Pesquisa_Produto.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Grade = True
            .Tipo_Normal = True
            .Tipo_Edicao = True
            .Tipo_Lote = True
            .Tipo_Servico = True
            .Tipo_Serie = True
        End With

        With _Pesquisa_Produto
            .Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Dtp_Inicial, Text_Produto.Text, New Thickness(30, 40, 30, 40), Text_Produto, False, True, True, True, True)
        End With

        ' The handler is attached after Abrir_Selecao and once per new instance, so
        ' OnProductSelected runs for this search's result.
        AddHandler _Pesquisa_Produto.Terminou_Pesquisa, AddressOf OnProductSelected

    End Sub

    Private Sub OnProductSelected(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv_Busca)

        ' A cancelled product search leaves the previously chosen product untouched, unlike the
        ' supplier lookup, which clears its key first.
        If Cancelado Then Exit Sub

        ' Desabilita_Buscas brackets the three assignments and is reset to False afterward. The
        ' detail thus receives key, name and order with its search flag on the whole time.
        Controlador.Detalhe_Produto.Desabilita_Buscas = True

        Controlador.Detalhe_Produto.Valor_Chave = CType(Entidade_Selecionada, Prod_Serv).Codigo
        Controlador.Detalhe_Produto.Valor_Detalhe = CType(Entidade_Selecionada, Prod_Serv).Nome
        Controlador.Detalhe_Produto.Valor_Salvar = CType(Entidade_Selecionada, Prod_Serv).Ordem

        Controlador.Detalhe_Produto.Desabilita_Buscas = False

    End Sub

#End Region


#End Region

#Region "Teclas de Atalho da Tela"

    Private Sub Tela_Rel_Vendas_De_Produtos_Por_Cliente_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The Control state is read from the keyboard device, not from the event arguments.
        Dim Control As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P
                ' Ctrl+P goes through the same IsEnabled check as a mouse click, so a disabled
                ' print button cannot be triggered by keyboard.
                If Control Then
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                ' Escape closes the screen only while the control buttons are enabled. Neither
                ' branch of this case sets e.Handled.
                If Botoes_Controle_Tela.IsEnabled Then
                    Botoes_Controle_Tela.Fechar()
                End If

            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' PreviewMouseDoubleClick tunnels, so marking it handled stops the bubbling
        ' MouseDoubleClick from reaching the control-button area or its children.
        e.Handled = True
    End Sub

#End Region

#Region "Botoes"

    ''' <summary>
    ''' The handler has no parameters, which VB's relaxed delegate binding allows. This is what lets
    ''' the KeyDown handler call it directly for Ctrl+P.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        ' Clears error marks left by an earlier attempt, so only the fields failing this time show
        ' a message.
        Limpa_Mensagens_Erro(Me)

        ' Without the Corporate flag, no search runs and the user only sees the notice.
        If Not Seguranca.Habilita_Corporate Then

            Exibir(Tela_Raiz, Tela_Em_Si,
                                      "Atenção", "Este relatório é exclusivo das versões Corporate / Corporate Plus.",
                                      controle:=btnImprimir)

            Exit Sub
        End If

        ' Defaults to the print button. A validation catch below replaces it with the offending
        ' field, so the dialog points there.
        Dim Controle As Object = btnImprimir

        Try

            ' The report is not opened here. It opens from the Pesquisa_Concluida handler, and the
            ' log line is written only if this call does not throw.
            Controlador.Pesquisar_Vendas()

            Dim Log As String = "Imprimiu relatório - " & JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Controlador.Tipo)
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorio, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Relatorio_Vendas_De_Produtos_Por_Cliente, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Consulta, Log)

        Catch ex_obg As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Only the two date fields are mapped. For example, Nome_Campo "Data Final" marks
            ' Dtp_Final and points the dialog at it, while any other name leaves Controle on
            ' btnImprimir.
            Select Case ex_obg.Nome_Campo
                Case "Data Inicial"
                    Controle = Dtp_Inicial
                    Dtp_Inicial.Mensagem_Erro = ex_obg.Message
                Case "Data Final"
                    Controle = Dtp_Final
                    Dtp_Final.Mensagem_Erro = ex_obg.Message
            End Select

            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex_obg.Message, controle:=Controle)

        Catch ex_inc As S9_Excecao.Excecoes.Validacao.Campo_Incorreto

            Select Case ex_inc.Nome_Campo

                ' Only "Filial Acesso" maps to a field. Any other incorrect field shows its
                ' message against the print button.
                Case "Filial Acesso"
                    Controle = Text_Filial
                    Text_Filial.Mensagem_Erro = ex_inc.Message

            End Select

            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex_inc.Message, controle:=Controle)

        Catch ex_n As S9_Excecao.Excecoes.Validacao.Campo_Corporate

            Select Case ex_n.Nome_Campo
                ' A Corporate-only field error named "Novo Código" is pinned to cbo_Trocar.
                Case "Novo Código"
                    Controle = cbo_Trocar
                    cbo_Trocar.Mensagem_Erro = ex_n.Message
            End Select

            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex_n.Message, controle:=Controle)

        Catch ex As Exception

            ' Any other exception is shown under an "Erro" title instead of "Atenção", still
            ' pointing at the print button.
            Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, controle:=Controle)

        End Try

    End Sub

#End Region

#Region "RELATÓRIO"

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        ' Marks the event handled so this screen's handling stands in place of any default
        ' handling of the result.
        e.Handled = True

        If e.Exception IsNot Nothing Then

            ' After the user closes the message, focus moves to the next element in tab order.
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, _CallBack_Opcional:=
                   Sub()
                       MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                   End Sub)
            Exit Sub
        End If

        Dim Espera = New S9_Funcoes.Espera_Circular
        ' The wait screen is shown first. Its callback hops to a worker with Task.Run, which only
        ' queues work back onto the UI dispatcher. As a result, Abrir_Relatorio runs on the UI
        ' thread after the wait screen is up.
        Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True,
                    Async Sub()
                        Await Task.Run(Sub()
                                           Dispatcher.BeginInvoke(Sub()
                                                                      ' Relatorio.Retorno_Foco is set to btnImprimir
                                                                      ' before Abrir_Relatorio is called.
                                                                      S9_Classes.Relatorio.Retorno_Foco = btnImprimir
                                                                      Controlador.Abrir_Relatorio()
                                                                  End Sub)
                                       End Sub)
                    End Sub, Nothing, True, Nothing)

    End Sub

#End Region

End Class

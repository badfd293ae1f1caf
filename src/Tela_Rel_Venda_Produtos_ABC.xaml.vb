' Code-behind for a report screen that filters product sales and opens the report through the
' controller, which is also the screen's binding source. Each magnifier button either calls a
' Selecionar method on one of the controller's detail objects or builds a Tela_Busca_Simples
' search whose Terminou_Pesquisa handler writes the chosen record into the matching detail object.
' Printing calls Controlador.Pesquisar and maps each validation exception to the field it names.
' The controller then raises Pesquisa_Concluida, and the report opens behind a wait screen.
' Keyboard shortcuts reach the same print and close paths only while the print button is enabled.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports System.Data.Entity
Imports S9_Classe_Dados.Util
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports S9_Funcoes
Imports S9_Excecao

Partial Public Class Tela_Rel_Venda_Produtos_ABC : Inherits JaltaRioTela_Acoplavel

#Region "Controladores"

    ''' <summary>
    ''' The controller holds every filter value and detail object, and it produces the report.
    ''' WithEvents lets Controlador_Pesquisa_Concluida handle its Pesquisa_Concluida event.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Produtos_Vendas_ABC

    ''' <summary>
    ''' The two supplier-type searches and the two employee searches are kept in separate WithEvents
    ''' fields. Each Terminou_Pesquisa handler therefore knows which controller detail to fill.
    ''' Assigning a new instance on each magnifier click moves the Handles wiring to that instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Private WithEvents _Pesquisa_Vendedores As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    Private WithEvents _Pesquisa_Vendedores2 As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    Private WithEvents _Pesquisa_Comissionado As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' A single wait indicator is created with the screen and reused for every report opening.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular

#End Region


#Region "Inicialização / Fechamento"

    ''' <summary>
    ''' InitializeComponent must run first so the named controls exist. The XAML bindings then
    ''' resolve against the controller through DataContext.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

        DataContext = Me.Controlador

    End Sub

    ''' <summary>
    ''' Loaded can fire more than once for the same element. The Static flag is kept across calls,
    ''' so initial focus on the branch field is set only the first time.
    ''' </summary>
    Private Sub Tela_Rel_Acompanhamento_Estoque_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Static ja_carregou As Boolean = False

        If ja_carregou Then Exit Sub
        ja_carregou = True

        Me.Text_Filiais.Focus()

    End Sub

#End Region


    ''' <summary>
    ''' Runs when the controller raises Pesquisa_Concluida. Retorno_Foco is set to the print button
    ''' before Abrir_Relatorio runs, so it is already in place when the report opens.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida() Handles Controlador.Pesquisa_Concluida

        ' The wait screen stays up for the whole call to Abrir_Relatorio and is hidden after
        ' it returns or throws.
        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si)

        Try
            Dim a_Logo As String = ""
            a_Logo = Ambiente.Filial_Atual.Instancia.Logotipo_Pequena

            Relatorio.Retorno_Foco = Me.btnImprimir
            Me.Controlador.Abrir_Relatorio()
        Finally
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
        End Try

    End Sub


#Region "Botões da barra superior"

    ''' <summary>
    ''' Clears all previous error messages, then asks the controller to validate and search. The
    ''' print is logged only if Pesquisar returns without throwing. Each validation exception type
    ''' carries Nome_Campo, which picks the control that gets the message and that the dialog then
    ''' points to. A name not listed leaves that control Nothing but still shows the dialog.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        Dim ctr_faltou_atencao As Control = Nothing
        Dim di_In As Dialogo = Nothing
        Dim msg_atencao As String = ""
        Limpa_Mensagens_Erro(Me)

        Try
            Me.Controlador.Pesquisar()

            Dim texto_log As String = "Imprimiu relatório"
            Log.Log.Escrever(Log.Enum.Modulo.Relatorios, Log.Enum.Telas.Rel_Venda_Produtos_ABC, Log.Enum.Acao_INTERMEDIARIO.Imprimir, texto_log)
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Example: a missing end date raises Campo_Obrigatorio_Branco with Nome_Campo "Data
            ' Final". Data_Fim then shows the message and becomes the control passed to the
            ' dialog.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    ctr_faltou_atencao = Data_De
                    Data_De.Mensagem_Erro = ex.Message
                Case "Data Final"
                    ctr_faltou_atencao = Data_Fim
                    Data_Fim.Mensagem_Erro = ex.Message
                Case "Percentual para produtos A"
                    ctr_faltou_atencao = Text_A
                    Text_A.Mensagem_Erro = ex.Message
                Case "Percentual para produtos B"
                    ctr_faltou_atencao = Text_B
                    Text_B.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , Tamanhos_Dialogo_Modal.Media, , ctr_faltou_atencao)
        Catch ex As Excecoes.Validacao.Campo_Incorreto

            ' Only "Filial Acesso" is mapped for Campo_Incorreto. Any other field name shows the
            ' dialog with no control attached.
            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    ctr_faltou_atencao = Text_Filiais
                    Text_Filiais.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , Tamanhos_Dialogo_Modal.Media, , ctr_faltou_atencao)

        Catch ex As Excecoes.Validacao.Campo_Corporate
            ' Campo_Corporate errors are mapped to the client class, both salespeople and the
            ' commissioned party.
            Select Case ex.Nome_Campo
                Case "Classe Cliente"
                    ctr_faltou_atencao = Text_Classe_Cliente
                    Text_Classe_Cliente.Mensagem_Erro = ex.Message
                Case "Vendedor 1"
                    ctr_faltou_atencao = Text_Vendedor1
                    Text_Vendedor1.Mensagem_Erro = ex.Message
                Case "Vendedor 2"
                    ctr_faltou_atencao = Text_Vendedor2
                    Text_Vendedor2.Mensagem_Erro = ex.Message
                Case "Comissionado"
                    ctr_faltou_atencao = Text_Comissionado
                    Text_Comissionado.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , Tamanhos_Dialogo_Modal.Media, , ctr_faltou_atencao)

        Catch ex As Exception

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , Tamanhos_Dialogo_Modal.Media, , ctr_faltou_atencao)

        End Try

    End Sub

    ''' <summary>
    ''' Marks every double-click on the window control bar as handled in the preview phase, so the
    ''' bar's child elements never receive it.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The key is first assumed handled. Every path that does not act resets Handled to False so
    ''' the key keeps routing.
    ''' </summary>
    Private Sub Tela_Rel_Acompanhamento_Estoque_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        ' Compares the masked bits with the Control flag, so Ctrl is detected even when Shift or
        ' Alt is also held.
        Dim ctrl_Pressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            ' Plain P passes through to the focused control. Ctrl+P prints only while the print
            ' button is enabled, which blocks the shortcut wherever the button is disabled.
            Case Key.P
                If ctrl_Pressionado Then
                    If Me.btnImprimir.IsEnabled = True Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If

            ' Escape closes the screen only while printing is enabled. When the button is
            ' disabled, Escape is still marked handled and does nothing.
            Case Key.Escape

                If Me.btnImprimir.IsEnabled = True Then Botoes_Controle_Tela.Fechar()

            Case Else

                e.Handled = False

        End Select

    End Sub

#End Region


#Region "Eventos"

#Region "Período"

    ''' <summary>
    ''' Choosing an end date clears a pending error on the start date, together with its attention
    ''' message, so the pair can be revalidated on the next print.
    ''' </summary>
    Private Sub Data_Fim_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data_Fim.Data_Selecionada_Changed

        If Not String.IsNullOrEmpty(Me.Data_De.Mensagem_Erro) Then
            Me.Data_De.Mensagem_Erro = ""
            Me.Data_De.Mensagem_Atencao = ""
        End If

    End Sub

#End Region

#Region "Obrigatórios"

    ''' <summary>
    ''' Branch search through the controller's detail object. Text_Fornecedor, the next field in the
    ''' form's chain, is passed along with Text_Filiais itself, whose text seeds the search.
    ''' </summary>
    Private Sub Text_Filiais_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filiais.Clicou_Lupa
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Me.Text_Fornecedor, , Text_Filiais.Text, , , , , , , , Text_Filiais)
    End Sub

#End Region

#Region "Fornecedor"

    ''' <summary>
    ''' Builds a new supplier search on each click. It has three layouts, and photos are loaded only
    ''' in the complete layout. The lambda keeps that in step when the user switches layout, and the
    ''' line after it applies the same rule to the initial layout.
    ''' </summary>
    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fornecedor.Clicou_Lupa
        Dim Controles_Busca_Simples As String() = {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}
        Me._Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", Controles_Busca_Simples, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView, , , , , , , , , , , , , New Classe_Cli_For(False, False))
        ' Muda o template
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                              _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                                                          End Sub
        ' Força a primeira vez
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor"

        ' Clears any prior filter state first, then limits results to active suppliers only, shown
        ' three per page.
        Dim filtros = _Pesquisa_Fornecedor.Controlador.Controlador_Filtro
        filtros.Limpar_Propriedades()
        filtros.Tipo_Cliente = False
        filtros.Tipo_Comissionado = False
        filtros.Tipo_Outros = False
        filtros.Tipo_Revendedor = False
        filtros.Tipo_Fornecedor = True
        filtros.Tipo_Funcionario = False
        filtros.Todos_Ativo_Inativo = False
        filtros.Registros_Pagina = 3
        filtros.Ativo = True
        ' The search needs at least 908 by 432. This screen is animated to that size before the
        ' search is shown inside it.
        With _Pesquisa_Fornecedor
            .MinHeight = 432
            .MinWidth = 908
        End With

        ' When the host window is a JaltaRioJanela_Host, the window itself is resized along with
        ' the screen in both animation callbacks.
        Dim tela_pesquisa As Window = Janela_Responsavel
        Dim objeto As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(objeto, CInt(objeto.ActualHeight), CInt(_Pesquisa_Fornecedor.MinHeight), , 100, 0,
                                       Sub()
                                           objeto.Height = _Pesquisa_Fornecedor.MinHeight
                                           If TypeOf tela_pesquisa Is JaltaRioJanela_Host Then
                                               tela_pesquisa.Width = _Pesquisa_Fornecedor.MinWidth
                                           End If
                                       End Sub, False)
        ' The search is opened and made visible only from the width animation's completion
        ' callback. It starts at zero opacity so that Exibir brings it into view after the resize.
        Modulo_Animacoes.Animar_Largura(objeto, CInt(objeto.ActualWidth), CInt(_Pesquisa_Fornecedor.MinWidth), , 100, 0,
                                        Sub()
                                            Me._Pesquisa_Fornecedor.Opacity = 0
                                            _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Me.Text_Classe_Cliente, Text_Fornecedor.Text, New Thickness(10, 50, 10, 50), Text_Fornecedor, False, True, True, True, True)
                                            _Pesquisa_Fornecedor.Exibir(100, 0, , True)
                                            objeto.Width = _Pesquisa_Fornecedor.MinWidth
                                            If TypeOf tela_pesquisa Is JaltaRioJanela_Host Then
                                                tela_pesquisa.Height = _Pesquisa_Fornecedor.MinHeight
                                            End If
                                        End Sub, False)
    End Sub


    ''' <summary>
    ''' Always animates the screen back to Tela_Raiz's minimum size, even on cancel or an empty
    ''' result. Only after that does it stop when there is nothing to store. A chosen supplier's
    ''' Ordem, Codigo and Nome are written to Detalhe_Cli_For. Desabilita_Buscas stays True while
    ''' the three values are set and is cleared afterwards.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa
        Dim tela_pesquisa As Window = Janela_Responsavel
        Dim objeto As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(objeto, CInt(objeto.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), , 100, 0, Sub() objeto.Height = Me.Tela_Raiz.MinHeight, True)
        Modulo_Animacoes.Animar_Largura(objeto, CInt(objeto.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), , 100, 0, Sub() objeto.Width = Me.Tela_Raiz.MinWidth, True)

        If Cancelado = True Or Entidade_Selecionada Is Nothing Then Exit Sub
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
        Controlador.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
        Controlador.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
        Controlador.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = False
    End Sub


#End Region

#Region "Classe Cliente"
    ''' <summary>
    ''' Client class lookup. Text_Vendedor1 is passed as the next field in the form's chain.
    ''' </summary>
    Private Sub Text_Classe_Cliente_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Classe_Cliente.Clicou_Lupa
        Controlador.Detalhe_Classe_Cliente.Selecionar(Tela_Raiz, Tela_Em_Si, "Classes de Cliente - Busca", Me.Text_Vendedor1, , Me.Text_Classe_Cliente.Text, , , , , , , , Me.Text_Classe_Cliente)
    End Sub
#End Region

#Region "Vendedor 1"

    ''' <summary>
    ''' Employee search restricted to salespeople, three per page. Photos load only in the complete
    ''' layout. Unlike the supplier search, it opens immediately without resizing the screen.
    ''' </summary>
    Private Sub Text_Vendedor1_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Vendedor1.Clicou_Lupa

        Dim Controles_Busca_Simples As String() = {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}
        Me._Pesquisa_Vendedores = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários  - Busca", Controles_Busca_Simples, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro, , , , , , , , , , , , , New Classe_Funcionarios(False, False))
        ' Muda o template
        AddHandler _Pesquisa_Vendedores.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                              _Pesquisa_Vendedores.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
                                                          End Sub
        Dim filtros = _Pesquisa_Vendedores.Controlador.Controlador_Filtro

        filtros.Todos_Vendedor_Tecnico = False
        filtros.Tecnico = False
        filtros.Vendedor_Tecnico = False
        filtros.Vendedor = True
        filtros.Todos_Vendedor_Tecnico = False
        filtros.Registros_Pagina = 3
        Me._Pesquisa_Vendedores.Opacity = 0
        ' Text_Vendedor2 is passed as the next field, and Text_Vendedor1's current text seeds the
        ' search.
        _Pesquisa_Vendedores.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Me.Text_Vendedor2, Me.Text_Vendedor1.Text, New Thickness(10, 50, 10, 50), Me.Text_Vendedor1, False, True, True, True, True)
        _Pesquisa_Vendedores.Exibir(100, 0, , True)

    End Sub

#End Region

#Region "Vendedor 2"
    ''' <summary>
    ''' Same setup as the first salesperson search, but kept in its own field. Its result therefore
    ''' lands in Detalhe_Vendedor2, and Text_Comissionado is passed as the next field.
    ''' </summary>
    Private Sub Text_Vendedor2_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Vendedor2.Clicou_Lupa
        Dim Controles_Busca_Simples As String() = {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}
        Me._Pesquisa_Vendedores2 = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários  - Busca", Controles_Busca_Simples, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro, , , , , , , , , , , , , New Classe_Funcionarios(False, False))
        ' Muda o template
        AddHandler _Pesquisa_Vendedores2.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                               _Pesquisa_Vendedores2.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
                                                           End Sub
        Dim filtros = _Pesquisa_Vendedores2.Controlador.Controlador_Filtro

        filtros.Todos_Vendedor_Tecnico = False
        filtros.Tecnico = False
        filtros.Vendedor_Tecnico = False
        filtros.Vendedor = True
        filtros.Todos_Vendedor_Tecnico = False
        filtros.Registros_Pagina = 3
        Me._Pesquisa_Vendedores2.Opacity = 0
        _Pesquisa_Vendedores2.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Me.Text_Comissionado, Me.Text_Vendedor2.Text, New Thickness(10, 50, 10, 50), Me.Text_Vendedor2, False, True, True, True, True)
        _Pesquisa_Vendedores2.Exibir(100, 0, , True)
    End Sub
#End Region

#Region "Comissionado"
    ''' <summary>
    ''' The title uses the system's configurable label for the commissioned party. Results are
    ''' limited to active records of the commissioned type only.
    ''' </summary>
    Private Sub Text_Comissionado_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Comissionado.Clicou_Lupa
        Dim Controles_Busca_Simples As String() = {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}
        Me._Pesquisa_Comissionado = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(Ambiente.Sistema.Texto_Editavel_Comissionado + " - Busca", Controles_Busca_Simples, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView, , , , , , , , , , , , , New Classe_Cli_For(False, False))
        ' Muda o template
        AddHandler _Pesquisa_Comissionado.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                                _Pesquisa_Comissionado.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                                                            End Sub

        Dim filtros = _Pesquisa_Comissionado.Controlador.Controlador_Filtro
        filtros.Limpar_Propriedades()
        filtros.Tipo_Cliente = False
        filtros.Tipo_Comissionado = True
        filtros.Tipo_Outros = False
        filtros.Tipo_Revendedor = False
        filtros.Tipo_Fornecedor = False
        filtros.Tipo_Funcionario = False
        filtros.Todos_Ativo_Inativo = False
        filtros.Ativo = True
        filtros.Registros_Pagina = 3
        Me._Pesquisa_Comissionado.Opacity = 0
        ' After the commissioned party, the chain moves on to the start date field Data_De.
        _Pesquisa_Comissionado.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Me.Data_De, Me.Text_Comissionado.Text, New Thickness(10, 50, 10, 50), Me.Text_Comissionado, False, True, True, True, True)
        _Pesquisa_Comissionado.Exibir(100, 0, , True)
    End Sub
#End Region

#Region "Informações do Perído"


    ''' <summary>
    ''' A cancelled or empty search changes nothing. Otherwise Ordem, Codigo and Apelido, rather
    ''' than Nome, go into Detalhe_Vendedor with lookups disabled during the assignments.
    ''' </summary>
    Private Sub _Pesquisa_Vendedores_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedores.Terminou_Pesquisa
        If Cancelado = True Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub
        Controlador.Detalhe_Vendedor.Desabilita_Buscas = True
        Controlador.Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
        Controlador.Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
        Controlador.Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Apelido
        Controlador.Detalhe_Vendedor.Desabilita_Buscas = False
    End Sub

    ''' <summary>
    ''' Mirrors the first salesperson handler, but fills Detalhe_Vendedor2.
    ''' </summary>
    Private Sub _Pesquisa_Vendedores2_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedores2.Terminou_Pesquisa
        If Cancelado = True Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub
        Controlador.Detalhe_Vendedor2.Desabilita_Buscas = True
        Controlador.Detalhe_Vendedor2.Valor_Salvar = Entidade_Selecionada.Ordem
        Controlador.Detalhe_Vendedor2.Valor_Chave = Entidade_Selecionada.Codigo
        Controlador.Detalhe_Vendedor2.Valor_Detalhe = Entidade_Selecionada.Apelido
        Controlador.Detalhe_Vendedor2.Desabilita_Buscas = False
    End Sub
    ''' <summary>
    ''' This search's result arrives as Cli_For, while the supplier search returns
    ''' Cli_For_Movimento. The name stored here is Nome.
    ''' </summary>
    Private Sub _Pesquisa_Comissionado_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For) Handles _Pesquisa_Comissionado.Terminou_Pesquisa
        If Cancelado = True Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub
        Controlador.Detalhe_Comissionado.Desabilita_Buscas = True
        Controlador.Detalhe_Comissionado.Valor_Salvar = Entidade_Selecionada.Ordem
        Controlador.Detalhe_Comissionado.Valor_Chave = Entidade_Selecionada.Codigo
        Controlador.Detalhe_Comissionado.Valor_Detalhe = Entidade_Selecionada.Nome
        Controlador.Detalhe_Comissionado.Desabilita_Buscas = False
    End Sub
#End Region

#End Region

#Region "Fabricante"

    ''' <summary>
    ''' Manufacturer lookup, followed by the product class field.
    ''' </summary>
    Private Sub Text_Fabricante_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Fabricante.Clicou_Lupa
        Controlador.Detalhe_Fabricante.Selecionar(Tela_Raiz, Tela_Em_Si, "Fabricantes - Busca", Me.Text_Classe, , Me.Text_Fabricante.Text, , , , , , , , Me.Text_Fabricante)
    End Sub

#End Region

#Region "Classe de Produtos"

    ''' <summary>
    ''' Product classification lookups run in the order class, subclass, group, family. Each passes
    ''' the next field in that order.
    ''' </summary>
    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Classe.Clicou_Lupa
        Controlador.Detalhe_Classe.Selecionar(Tela_Raiz, Tela_Em_Si, "Classes - Busca", Me.Text_Subclasse, , Me.Text_Classe.Text, , , , , , , , Me.Text_Classe)
    End Sub
    Private Sub Text_Subclasse_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Subclasse.Clicou_Lupa
        Controlador.Detalhe_SubClasse.Selecionar(Tela_Raiz, Tela_Em_Si, "Subclasses - Busca", Me.Text_Grupo, , Me.Text_Subclasse.Text, , , , , , , , Me.Text_Subclasse)
    End Sub

#End Region

#Region "Grupo de Produtos"

    ''' <summary>
    ''' Group lookup, passing family as the next field. The family lookup then passes the first free
    ''' search field.
    ''' </summary>
    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Grupo.Clicou_Lupa
        Controlador.Detalhe_Grupos.Selecionar(Tela_Raiz, Tela_Em_Si, "Grupos - Busca", Me.Text_Familia, , Me.Text_Grupo.Text, , , , , , , , Me.Text_Grupo)
    End Sub

    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Familia.Clicou_Lupa
        Controlador.Detalhe_Familia.Selecionar(Tela_Raiz, Tela_Em_Si, "Famílias - Busca", Me.Text_Pesquisa1, , Me.Text_Familia.Text, , , , , , , , Me.Text_Familia)
    End Sub

#End Region

#Region "Pesquisas"

    ''' <summary>
    ''' Titles for the three free search fields come from the controller's Pesquisa1 to Pesquisa3
    ''' labels. Example: a label "Cor" gives the title "Cor - Busca".
    ''' </summary>
    Private Sub Text_Pesquisa1_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
        Controlador.Detalhe_Pesquisa_1.Selecionar(Tela_Raiz, Tela_Em_Si, Me.Controlador.Pesquisa1 + " - Busca", Me.Text_Pesquisa2, , Me.Text_Pesquisa1.Text, , , , , , , , Me.Text_Pesquisa1)
    End Sub

    Private Sub Text_Pesquisa2_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
        Controlador.Detalhe_Pesquisa_2.Selecionar(Tela_Raiz, Tela_Em_Si, Me.Controlador.Pesquisa2 + " - Busca", Me.Text_Pesquisa3, , Me.Text_Pesquisa2.Text, , , , , , , , Me.Text_Pesquisa2)
    End Sub

    ''' <summary>
    ''' The last field in the chain passes the print button as the next control.
    ''' </summary>
    Private Sub Text_Pesquisa3_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
        Controlador.Detalhe_Pesquisa_3.Selecionar(Tela_Raiz, Tela_Em_Si, Me.Controlador.Pesquisa3 + " - Busca", Me.btnImprimir, , Me.Text_Pesquisa3.Text, , , , , , , , Me.Text_Pesquisa3)
    End Sub

#End Region

End Class

' Collects the filters for an ABC sales-by-customer report and asks a controller object to run it.
' The controller is the screen's DataContext. btnImprimir, or Ctrl+P, calls its Pesquisar, and
' each typed validation exception becomes an error message on the matching field. The controller's
' Pesquisa_Concluida event then either shows the failure or opens a circular wait screen, which
' Fechar_Tela_Espera later hides. The branch and client-class fields use lookups on detail objects
' of the controller. The supplier, two seller and commissioned fields each open a search panel:
' the screen first grows to the panel's minimum size, and when the search ends it shrinks back and
' the chosen record is written into a detail object on the controller.
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao

Public Class Tela_Rel_Venda_Cliente_ABC
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel


    ''' <summary>
    ''' Created with the screen and set as DataContext in New, so the XAML bindings and this code
    ''' share the same object. WithEvents lets Controlador_Pesquisa_Concluida receive its completion
    ''' event.
    ''' </summary>
    Public WithEvents Controlador As Classe_Vendas_Por_Cliente_ABC_Relatorio = New Classe_Vendas_Por_Cliente_ABC_Relatorio()
    ''' <summary>
    ''' Search panels are rebuilt on every magnifier click. Because they are WithEvents fields,
    ''' assigning a new panel moves the Terminou_Pesquisa handler to it, so only the latest panel
    ''' reports back.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Private WithEvents _Pesquisa_Vendedores As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    ''' <summary>
    ''' Kept apart from _Pesquisa_Vendedores so that the second seller's result goes through its own
    ''' handler into Detalhe_Vendedor2 and not into Detalhe_Vendedor.
    ''' </summary>
    Private WithEvents _Pesquisa_Vendedores2 As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    ''' <summary>
    ''' Uses the same customer/supplier entity types as _Pesquisa_Fornecedor. Its filter selects
    ''' commissioned parties instead, and its handler writes Detalhe_Comissionado.
    ''' </summary>
    Private WithEvents _Pesquisa_Comissionado As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    ''' <summary>
    ''' Replaced with a fresh instance each time a report completes, so Fechar_Tela_Espera always
    ''' hides the instance that was shown last.
    ''' </summary>
    Private Tela_Espera As Espera_Circular = New Espera_Circular()
    ''' <summary>
    ''' After InitializeComponent, the screen's bindings resolve against Controlador, the same
    ''' object whose Pesquisar runs the report.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Controlador

    End Sub
    Private Sub Tela_Rel_Acompanhamento_Estoque_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front. Each branch that does not consume it sets Handled
        ' back to False so routing continues.
        e.Handled = True

        ' The And mask tests only the Control bit. For Ctrl+Shift+P, Modifiers is Control Or
        ' Shift, and (Control Or Shift) And Control equals Control, so the combination still
        ' counts as Ctrl.
        Dim ctl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key
            Case Key.P
                'Ctrl + P para imprimir
                If ctl Then
                    ' Ctrl+P prints only while the button is enabled. When the button is disabled,
                    ' Handled stays True and the key is swallowed.
                    If btnImprimir.IsEnabled() Then
                        ' Calls the click handler directly. It takes no parameters, which Handles
                        ' still accepts for Click through relaxed delegate conversion.
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                ' Escape closes the screen only while printing is available. Otherwise the key is
                ' consumed and nothing happens.
                If btnImprimir.IsEnabled() Then
                    Botoes_Controle_Tela.Fechar()
                Else
                    e.Handled = True
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub
    ''' <summary>
    ''' Runs the report from the current filters. It is reached either by clicking the button or
    ''' through Ctrl+P in the key handler.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        'Índica o controle que está info
        Dim ctrl_Focar As Control = Nothing
        Dim Msg_Aviso_Result As Dialogo = Nothing
        Dim Msg_Aviso_Text = ""

        ' Clears error messages left from an earlier attempt, so that only the field failing now
        ' is marked.
        Funcoes.Limpa_Mensagens_Erro(Me)

        Try
            ' Validation failures come back as typed exceptions carrying Nome_Campo and are caught
            ' below. The lines after this call run only when Pesquisar returns without throwing.
            Controlador.Pesquisar()
            Dim strLog As String

            ' The log entry is tagged with the reports module, this report's screen and the print
            ' action. It is written only after Pesquisar has returned normally.
            strLog = "Imprimiu relatório"

            'Grava no Log
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorios, S9_Classe_Dados.Util.Log.Enum.Telas.Relatorio_Venda_Por_Cliente_ABC, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir, strLog)

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Nome_Campo is matched against exact captions. A caption not listed here leaves
            ' ctrl_Focar as Nothing, so no field is marked and the dialog opens with Nothing as
            ' sender.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    ctrl_Focar = Data_De
                    Data_De.Mensagem_Erro = ex.Message
                Case "Data Final"
                    ctrl_Focar = Data_Fim
                    Data_Fim.Mensagem_Erro = ex.Message
                Case "Percentual para produtos A"
                    ctrl_Focar = Text_A
                    Text_A.Mensagem_Erro = ex.Message
                Case "Percentual para produtos B"
                    ctrl_Focar = Text_B
                    Text_B.Mensagem_Erro = ex.Message
            End Select

            ' The same message appears twice: under the field through Mensagem_Erro, and in this
            ' dialog, which receives the marked control as sender.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                                sender:=ctrl_Focar)
        Catch ex As Excecoes.Validacao.Campo_Incorreto
            ' "Filial Acesso" is the only caption mapped for Campo_Incorreto. It marks the branch
            ' field, which is the field focused when the screen first loads.
            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    ctrl_Focar = Text_Filiais
                    Text_Filiais.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                sender:=ctrl_Focar)
        Catch ex As Excecoes.Validacao.Campo_Corporate
            ' Campo_Corporate captions map to the client-class, first seller, second seller and
            ' commissioned lookups. The supplier field is not among them.
            Select Case ex.Nome_Campo
                Case "Classe Cliente"
                    ctrl_Focar = Text_Classe_Cliente
                    Text_Classe_Cliente.Mensagem_Erro = ex.Message
                Case "Vendedor 1"
                    ctrl_Focar = Text_Vendedor1
                    Text_Vendedor1.Mensagem_Erro = ex.Message
                Case "Vendedor 2"
                    ctrl_Focar = Text_Vendedor2
                    Text_Vendedor2.Mensagem_Erro = ex.Message
                Case "Comissionado"
                    ctrl_Focar = Text_Comissionado
                    Text_Comissionado.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                sender:=ctrl_Focar)

        Catch ex As Exception
            ' Any other exception opens only an "Erro" dialog. ctrl_Focar is still Nothing here
            ' because no caption mapping ran.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, sender:=ctrl_Focar)
        End Try
    End Sub

    ''' <summary>
    ''' Sets Handled first, then branches on whether the event carries an exception.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        e.Handled = True
        If e.Exception IsNot Nothing Then
            ' On failure the dialog is shown without a sender. Its CallBack_Opcional_Retorno moves
            ' keyboard focus on with a Next traversal request.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", e.Exception.Message,
                                          sender:=Nothing,
                                          CallBack_Opcional_Retorno:=Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                            )
        Else
            ' A new Espera_Circular is created for each completion. Exibir_Tela is told to wait
            ' for data loading, and the opacity callback it receives hides the wait screen through
            ' Fechar_Tela_Espera.
            Tela_Espera = New Espera_Circular
            Modulo_Animacoes.Exibir_Tela(Tela_Espera, Me.Tela_Raiz, Tela_Em_Si, Aguarde_Carregar_Dados:=True, CallBack_Carregar_Dados:=New Animacoes.Opacidade_CallBack(Sub() Fechar_Tela_Espera()))
        End If
    End Sub
    ''' <summary>The report has been read and opened: the wait screen goes.</summary>
    Private Sub Fechar_Tela_Espera()
        ' Hides whatever instance Tela_Espera holds at that moment, which is the one created in
        ' Controlador_Pesquisa_Concluida.
        Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
    End Sub
    Private Sub Tela_Rel_Acompanhamento_Estoque_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance. Focus is therefore set only
        ' on this screen's first Loaded, and later Loaded events, raised each time WPF re-attaches
        ' the element, return early.
        Static Carregada As Boolean = False
        If Carregada Then Return
        Carregada = True
        Me.Text_Filiais.Focus()
    End Sub
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Marking the tunnelling double-click as handled stops it before the button bar's own
        ' bubbling handlers see it.
        e.Handled = True
    End Sub

    Private Sub Data_Fim_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data_Fim.Data_Selecionada_Changed
        ' Changing the end date clears Data_De's messages only when it shows an error; in that
        ' case both the error and the attention text are emptied. An attention message on its own
        ' is left as it is.
        If Not String.IsNullOrEmpty(Me.Data_De.Mensagem_Erro) Then
            Me.Data_De.Mensagem_Erro = ""
            Me.Data_De.Mensagem_Atencao = ""
        End If
    End Sub

#Region " Lupa Fornecedor "

    ''' <summary>
    ''' Each lookup in this file is given the field that follows it in the chain branch, supplier,
    ''' client class, first seller, second seller, commissioned, Data_De. Here that field is
    ''' Text_Fornecedor, passed right after the title.
    ''' </summary>
    Private Sub Text_Filiais_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filiais.Clicou_Lupa
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Fornecedor, Nothing, Text_Filiais.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(10, 50, 10, 50), Text_Filiais, False, False, , Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fornecedor.Clicou_Lupa
        ' A new supplier panel is built on every click, with three layouts, the customer/supplier
        ' filter view and "Nome" as the column argument.
        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(
                                    "Fornecedores - Busca",
                                    {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                    "Estilo_Expander_Busca_Movimento",
                                    "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView(),
                                    Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, ,
                                    New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)
        ' Photos are fetched only in the full layout. This handler keeps Pesquisar_Fotos in step
        ' when the layout changes; switching to "Busca_Media_CliFor", for example, sets it to
        ' False. The next line sets it for the layout the panel opens with.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                              _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                          End Sub
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor")

        With _Pesquisa_Fornecedor.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Registros_Pagina = 3
            .Ativo = True
        End With
        ' The screen is animated toward this size before the panel appears. From an ActualHeight
        ' of 299.6 and an ActualWidth of 600, CInt turns the start values into 300 and 600, and
        ' the targets are 432 and 908.
        _Pesquisa_Fornecedor.MinHeight = 432
        _Pesquisa_Fornecedor.MinWidth = 908

        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me
        ' The height animation finishes first. Its callback fixes the height and, in a
        ' JaltaRioJanela_Host, the window width.
        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(_Pesquisa_Fornecedor.MinHeight), Nothing, 100, 0,
                                       Sub()
                                           Elemento.Height = _Pesquisa_Fornecedor.MinHeight
                                           If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                               Janela.Width = _Pesquisa_Fornecedor.MinWidth
                                           End If
                                       End Sub, False)
        ' The panel opens only in the width animation's completion callback. There it is made
        ' transparent, opened with Text_Fornecedor.Text, and faded in. Then the element width, and
        ' for the host window type the window height, are set to the panel's minimum.
        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(_Pesquisa_Fornecedor.MinWidth), Nothing, 100, 0,
                                        Sub()
                                            _Pesquisa_Fornecedor.Opacity = 0
                                            _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Classe_Cliente, Text_Fornecedor.Text, New Thickness(10, 50, 10, 50), Text_Fornecedor, False, True, True, True, True)
                                            JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Fornecedor, 100, 0, Nothing, True)
                                            Elemento.Width = _Pesquisa_Fornecedor.MinWidth
                                            If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                Janela.Height = _Pesquisa_Fornecedor.MinHeight
                                            End If
                                        End Sub, False)
    End Sub
    ''' <summary>
    ''' The screen is restored to Tela_Raiz's minimum size before the result is examined, so it
    ''' shrinks back whether or not the search was cancelled.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa
        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        With Me

            Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Elemento.Height = Me.Tela_Raiz.MinHeight, True)
            Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Elemento.Width = Me.Tela_Raiz.MinWidth, True)


            ' A cancelled search, or one that returns no entity, leaves Detalhe_Cli_For unchanged.
            If Cancelado Or Entidade_Selecionada Is Nothing Then Return

            With .Controlador.Detalhe_Cli_For

                ' Desabilita_Buscas is True only while Valor_Salvar, Valor_Chave and Valor_Detalhe
                ' are written from Ordem, Codigo and Nome, in that order. It is set back to False
                ' right after.
                .Desabilita_Buscas = True

                .Valor_Salvar = Entidade_Selecionada.Ordem
                .Valor_Chave = Entidade_Selecionada.Codigo
                .Valor_Detalhe = Entidade_Selecionada.Nome

                .Desabilita_Buscas = False
            End With
        End With
    End Sub
    ''' <summary>
    ''' Opens the client-class lookup through Detalhe_Classe_Cliente with the typed text. It hands
    ''' on Text_Vendedor1 and, unlike the branch lookup, passes Nothing where that lookup passes a
    ''' Thickness.
    ''' </summary>
    Private Sub Text_Classe_Cliente_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Classe_Cliente.Clicou_Lupa
        Me.Controlador.Detalhe_Classe_Cliente.Selecionar(Tela_Raiz, Tela_Em_Si, "Classes de Cliente - Busca", Text_Vendedor1, Nothing, Text_Classe_Cliente.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Classe_Cliente, False, False, , Nothing, 0, True, True, True, "")
    End Sub
#End Region

#Region "Vendedor 1 e 2"
    ''' <summary>
    ''' Follows the same grow-then-open sequence as the supplier panel, for the first seller, with
    ''' the three employee layouts and the employee filter view.
    ''' </summary>
    Private Sub Text_Vendedor1_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Vendedor1.Clicou_Lupa
        _Pesquisa_Vendedores = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)(
                                    "Funcionários  - Busca",
                                    {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                    "Estilo_Expander_Busca_Movimento",
                                    "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro(),
                                    Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, ,
                                    New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        AddHandler _Pesquisa_Vendedores.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                              _Pesquisa_Vendedores.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
                                                          End Sub
        ' This filter is not cleared first. Only the role flags and the page size are set, leaving
        ' Vendedor as the only role set to True and three rows per page.
        With _Pesquisa_Vendedores.Controlador.Controlador_Filtro
            .Todos_Vendedor_Tecnico = False
            .Tecnico = False
            .Vendedor_Tecnico = False
            .Vendedor = True
            .Todos_Vendedor_Tecnico = False
            .Registros_Pagina = 3
        End With
        ' Same 432 by 908 target as the supplier panel, so the screen grows to the same size for
        ' either lookup.
        _Pesquisa_Vendedores.MinHeight = 432
        _Pesquisa_Vendedores.MinWidth = 908

        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me
        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(_Pesquisa_Vendedores.MinHeight), Nothing, 100, 0,
                                       Sub()
                                           Elemento.Height = _Pesquisa_Vendedores.MinHeight
                                           If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                               Janela.Width = _Pesquisa_Vendedores.MinWidth
                                           End If
                                       End Sub, False)
        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(_Pesquisa_Vendedores.MinWidth), Nothing, 100, 0,
                                        Sub()
                                            _Pesquisa_Vendedores.Opacity = 0
                                            ' Hands on Text_Vendedor2 as the next field, and seeds
                                            ' the panel with the text already in Text_Vendedor1.
                                            _Pesquisa_Vendedores.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Vendedor2, Text_Vendedor1.Text, New Thickness(10, 50, 10, 50), Text_Vendedor1, False, True, True, True, True)
                                            JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Vendedores, 100, 0, Nothing, True)
                                            Elemento.Width = _Pesquisa_Vendedores.MinWidth
                                            If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                Janela.Height = _Pesquisa_Vendedores.MinHeight
                                            End If
                                        End Sub, False)
    End Sub
    ''' <summary>
    ''' Same shrink-then-apply order as the supplier handler. A cancelled search and an empty
    ''' selection are tested separately but have the same effect.
    ''' </summary>
    Private Sub _Pesquisa_Vendedores_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedores.Terminou_Pesquisa
        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        With Me
            Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Elemento.Height = Me.Tela_Raiz.MinHeight, True)
            Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Elemento.Width = Me.Tela_Raiz.MinWidth, True)

            If Cancelado Then Return
            If Entidade_Selecionada Is Nothing Then Return

            With Controlador.Detalhe_Vendedor

                .Desabilita_Buscas = True

                .Valor_Salvar = Entidade_Selecionada.Ordem
                .Valor_Chave = Entidade_Selecionada.Codigo
                ' Sellers are displayed by Apelido, whereas the supplier and commissioned fields
                ' show Nome.
                .Valor_Detalhe = Entidade_Selecionada.Apelido

                .Desabilita_Buscas = False
            End With

        End With
    End Sub

    ''' <summary>
    ''' Same as the first seller's panel, except that Text_Comissionado is handed on and the result
    ''' goes to _Pesquisa_Vendedores2_Terminou_Pesquisa.
    ''' </summary>
    Private Sub Text_Vendedor2_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Vendedor2.Clicou_Lupa
        _Pesquisa_Vendedores2 = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)(
                            "Funcionários  - Busca",
                            {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                            "Estilo_Expander_Busca_Movimento",
                            "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro(),
                            Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, ,
                            New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        AddHandler _Pesquisa_Vendedores2.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                               _Pesquisa_Vendedores2.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
                                                           End Sub
        ' Same role flags and page size as the first seller's filter, so both seller fields offer
        ' the same people.
        With _Pesquisa_Vendedores2.Controlador.Controlador_Filtro
            .Todos_Vendedor_Tecnico = False
            .Tecnico = False
            .Vendedor_Tecnico = False
            .Vendedor = True
            .Todos_Vendedor_Tecnico = False
            .Registros_Pagina = 3
        End With
        _Pesquisa_Vendedores2.MinHeight = 432
        _Pesquisa_Vendedores2.MinWidth = 908

        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me
        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(_Pesquisa_Vendedores2.MinHeight), Nothing, 100, 0,
                                       Sub()
                                           Elemento.Height = _Pesquisa_Vendedores2.MinHeight
                                           If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                               Janela.Width = _Pesquisa_Vendedores2.MinWidth
                                           End If
                                       End Sub, False)
        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(_Pesquisa_Vendedores2.MinWidth), Nothing, 100, 0,
                                        Sub()
                                            _Pesquisa_Vendedores2.Opacity = 0
                                            _Pesquisa_Vendedores2.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Comissionado, Text_Vendedor2.Text, New Thickness(10, 50, 10, 50), Text_Vendedor2, False, True, True, True, True)
                                            JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Vendedores2, 100, 0, Nothing, True)
                                            Elemento.Width = _Pesquisa_Vendedores2.MinWidth
                                            If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                Janela.Height = _Pesquisa_Vendedores2.MinHeight
                                            End If
                                        End Sub, False)
    End Sub
    ''' <summary>
    ''' Writes the chosen employee into Detalhe_Vendedor2. Desabilita_Buscas brackets the writes of
    ''' Ordem, Codigo and Apelido, as in the first seller's handler.
    ''' </summary>
    Private Sub _Pesquisa_Vendedores2_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedores2.Terminou_Pesquisa
        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        With Me
            Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Elemento.Height = Me.Tela_Raiz.MinHeight, True)
            Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Elemento.Width = Me.Tela_Raiz.MinWidth, True)

            If Cancelado Then Return
            If Entidade_Selecionada Is Nothing Then Return

            With Controlador.Detalhe_Vendedor2

                .Desabilita_Buscas = True

                .Valor_Salvar = Entidade_Selecionada.Ordem
                .Valor_Chave = Entidade_Selecionada.Codigo
                .Valor_Detalhe = Entidade_Selecionada.Apelido

                .Desabilita_Buscas = False
            End With

        End With

    End Sub
#End Region

#Region "Comissionado"
    ''' <summary>
    ''' The title is built from a system-wide editable label for commissioned parties followed by "
    ''' - Busca". The panel otherwise reuses the customer/supplier layouts and filter view.
    ''' </summary>
    Private Sub Text_Comissionado_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Comissionado.Clicou_Lupa
        _Pesquisa_Comissionado = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(
                            S9_Ambiente.Ambiente.Sistema.Texto_Editavel_Comissionado & " - Busca",
                            {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                            "Estilo_Expander_Busca_Movimento",
                            "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView(),
                            Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, ,
                            New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)
        AddHandler _Pesquisa_Comissionado.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                                _Pesquisa_Comissionado.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                            End Sub
        ' Cleared like the supplier filter, but Tipo_Comissionado is the only type flag set to
        ' True, active records only, three rows per page.
        With _Pesquisa_Comissionado.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = False
            .Tipo_Comissionado = True
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With
        ' This panel's minimum height is 532, 100 more than the other panels. From a 300-high
        ' screen, the height animation runs from 300 to 532 while the width still targets 908.
        _Pesquisa_Comissionado.MinHeight = 532
        _Pesquisa_Comissionado.MinWidth = 908

        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me
        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(_Pesquisa_Comissionado.MinHeight), Nothing, 100, 0,
                                       Sub()
                                           Elemento.Height = _Pesquisa_Comissionado.MinHeight
                                           If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                               Janela.Width = _Pesquisa_Comissionado.MinWidth
                                           End If
                                       End Sub, False)
        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(_Pesquisa_Comissionado.MinWidth), Nothing, 100, 0,
                                        Sub()
                                            _Pesquisa_Comissionado.Opacity = 0
                                            ' Hands on Data_De, the last step of the lookup chain,
                                            ' and seeds the panel with Text_Comissionado.Text.
                                            _Pesquisa_Comissionado.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Data_De, Text_Comissionado.Text, New Thickness(10, 50, 10, 50), Text_Comissionado, False, True, True, True, True)
                                            JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Comissionado, 100, 0, Nothing, True)
                                            Elemento.Width = _Pesquisa_Comissionado.MinWidth
                                            If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                Janela.Height = _Pesquisa_Comissionado.MinHeight
                                            End If
                                        End Sub, False)
    End Sub
    ''' <summary>
    ''' The event delivers a Cli_For rather than a Cli_For_Movimento. As in the other handlers, the
    ''' screen shrinks back before the cancel and empty checks.
    ''' </summary>
    Private Sub _Pesquisa_Comissionado_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For) Handles _Pesquisa_Comissionado.Terminou_Pesquisa
        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me


        With Me
            Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Elemento.Height = Me.Tela_Raiz.MinHeight, True)
            Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Elemento.Width = Me.Tela_Raiz.MinWidth, True)

            If Cancelado Then Return
            If Entidade_Selecionada Is Nothing Then Return

            With Controlador.Detalhe_Comissionado

                .Desabilita_Buscas = True

                ' Ordem, Codigo and Nome fill Detalhe_Comissionado while Desabilita_Buscas is
                ' True, and the flag is cleared right after.
                .Valor_Salvar = Entidade_Selecionada.Ordem
                .Valor_Chave = Entidade_Selecionada.Codigo
                .Valor_Detalhe = Entidade_Selecionada.Nome

                .Desabilita_Buscas = False
            End With

        End With

    End Sub
#End Region
End Class

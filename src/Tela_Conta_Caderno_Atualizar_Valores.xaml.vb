' Runs a WPF screen that finds receivable notebook accounts by branch, client and price table and
' rewrites their values. A button click or F2 starts the controller's search and shows a wait
' overlay. The controller's Pesquisa_Concluida event then either reports no results or opens a
' Yes/No confirmation. On Yes, the list is saved, a log entry is written and a result message is
' shown. The wait overlay stays visible across this whole chain and is hidden on every path that
' ends it. The branch and client lookups temporarily resize this screen, and the hosting window
' when it is a JaltaRioJanela_Host, to fit their search panels, then shrink it back.
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class Tela_Conta_Caderno_Atualizar_Valores
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Fixed screen identifier; the KeyDown handler passes it on F1 to open this screen's help.
    ''' </summary>
    Private _Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.Financeiro_Contas_Cadernos_Atualizar_Votos
    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

    Private _Espera_Circular As New Espera_Circular()
    ''' <summary>
    ''' Created on the first client lookup and then reused, so its filter, template and size setup
    ''' runs once; WithEvents wires Terminou_Pesquisa to _Pesquisa_Cliente_Terminou_Pesquisa.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Replaced on every search that returns rows; WithEvents moves the Dialogo_Concluido handler
    ''' to the newest instance.
    ''' </summary>
    Private WithEvents _Dialogo_Confirmacao As Dialogo
    Private WithEvents _Controlador As Classe_Financeiro_Conta_Caderno_Atualizar_Valores_v2
    ''' <summary>
    ''' Built lazily for the receivable side with this screen as origin; assigning the WithEvents
    ''' field attaches the Pesquisa_Concluida handler at that moment.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Financeiro_Conta_Caderno_Atualizar_Valores_v2
        Get
            If _Controlador Is Nothing Then
                _Controlador = New Classe_Financeiro_Conta_Caderno_Atualizar_Valores_v2(Financeiro.Pagar_Receber.Receber, Financeiro.Tela_De_Origem.Tela_Financeiro_Contas_Caderno_Atualizar_Valores)
            End If
            Return _Controlador
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        ' Reading Controlador here forces its creation, so its events are wired and the XAML
        ' bindings have a source before the screen is used.
        DataContext = Controlador

        ' The binding has no explicit source, so the path Mensagem_Atualizacao resolves against
        ' whatever DataContext the overlay's text block inherits.
        Me._Espera_Circular.Mensagem.SetBinding(TextBlock.TextProperty, "Mensagem_Atualizacao")
    End Sub

#Region "Funções"

    ''' <summary>
    ''' Starts the search and shows the wait overlay; the remaining steps happen in
    ''' _Controlador_Pesquisa_Concluida and the confirmation dialog handler.
    ''' </summary>
    Private Sub B_Atualizar_Contas_Click() Handles B_Atualizar_Contas.Click

        B_Atualizar_Contas.Focus()

        ' Typed as Object so the late-bound Mensagem_Erro assignment below works on either input
        ' control; for any other field name it stays the button, which then receives focus.
        Dim Controle As Object = B_Atualizar_Contas
        Try

            ' Pesquisar runs before the overlay is shown, so a validation exception it throws
            ' means the overlay never appears.
            Controlador.Pesquisar()
            Exibir_Tela(Me._Espera_Circular, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
            ' Success leaves the overlay visible on purpose; it is hidden later by the
            ' empty-result branch or by the confirmation handler.
            Exit Sub

        Catch ex As Validacao.Campo_Obrigatorio_Branco
            ' Maps the exception's field name to the input that shows the error, e.g. "Filial"
            ' marks Filial_Busca and sends focus there once the dialog closes.
            Select Case ex.Nome_Campo
                Case "Filial"
                    Controle = Filial_Busca
                    Controle.Mensagem_Erro = ex.Message
                Case "Tabela de Preço"
                    Controle = Tabelas_Preco
                    Controle.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, CType(Controle, UIElement), Nothing, "", TextAlignment.Center, False, True, False)
            Exit Try

        Catch ex As Exception

            ' Any other failure reports the raw message and returns focus to the branch field.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.Filial_Busca, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Try

        End Try

        ' Only reached after one of the catches, hiding an overlay that may never have been shown.
        Ocultar_Tela(Me._Espera_Circular, 300, 0, True, Nothing, False, Nothing)

    End Sub

    ''' <summary>
    ''' Fires once the controller's search has filled Lista and decides between the empty-result
    ''' message and the confirmation dialog.
    ''' </summary>
    Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida

        ' With no rows there is nothing to confirm, so the overlay is hidden here and no dialog is
        ' created.
        If _Controlador.Lista.Count = 0 Then
            Ocultar_Tela(Me._Espera_Circular, 300, 0, True, Nothing, False, Nothing)

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Não foram encontradas contas com os filtros informados.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.Filial_Busca, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub
        End If

        ' The overlay stays up behind this dialog. Its answer arrives through Dialogo_Concluido,
        ' and "Não" is both the default and the text that handler tests for, so the two strings
        ' must stay equal.
        _Dialogo_Confirmacao = New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção",
                                           "Deseja realmente atualizar o valor de " & Controlador.Lista.Count & " conta(s)?",
                                           {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                           False, "Não", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Atualizar_Contas, False, "", True, False)


    End Sub

    ''' <summary>
    ''' Handles the confirmation answer: any button other than "Não" saves, so the overlay must be
    ''' hidden on every path below.
    ''' </summary>
    Private Sub _Dialogo_Confirmacao_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Confirmacao.Dialogo_Concluido

        If Dialogo.Botao_Selecionado = "Não" Then
            Ocultar_Tela(Me._Espera_Circular, 300, 0, True, Nothing, False, Nothing)
            Return
        End If

        Dim Mensagem_Erro As String = ""
        Dim Controle As Control = Me.B_Atualizar_Contas

        Try
            ' Saving comes first, so the log line and the success message are produced only when
            ' Gravar_Lista returns without throwing.
            Controlador.Gravar_Lista()

            ' The log text carries the key values of the selected branch and client filters plus
            ' the price table text as displayed.
            Dim Log As String = "Atualizou as contas. Filial " & CType(Controlador.Filtro.Detalhe_Filial, Detalhes_Sub_Tabela(Of Filiais, Detalhe_Sub_Tabela_Padrao)).Valor_Chave &
                    ". Cliente: " & CType(Controlador.Filtro.Detalhe_Cli_For, Detalhes_Sub_Tabela(Of Cli_For, Detalhe_Sub_Tabela_Padrao)).Valor_Chave &
                    ". Tabela: " & Me.Tabelas_Preco.Text

            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Financeiro, S9_Classe_Dados.Util.Log.Enum.Telas.Financeiro_Contas_Cadernos_Atualizar_Valores, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Atualizou, Log)

            ' On success the overlay is hidden before the message appears; the error path below
            ' does the reverse.
            Ocultar_Tela(Me._Espera_Circular, 300, 0, True, Nothing, False, Nothing)

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Atualização efetuada.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.Filial_Busca, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        Catch CLien As Campo_Obrigatorio_Branco

            Mensagem_Erro = CLien.Message
            ' Same field-to-control mapping as the click handler, but the control is typed, so
            ' Mensagem_Erro is set directly.
            Select Case CLien.Nome_Campo
                Case "Filial"
                    Controle = Me.Filial_Busca
                    Me.Filial_Busca.Mensagem_Erro = CLien.Message
                Case "Tabela de Preço"
                    Controle = Me.Tabelas_Preco
                    Me.Tabelas_Preco.Mensagem_Erro = CLien.Message

            End Select
            Exit Try

        Catch Exce As Exception

            ' Non-validation errors keep the button as the focus target and show only the
            ' exception message.
            Mensagem_Erro = Exce.Message
            Exit Try

        End Try

        ' Reached only after a catch; one shared dialog reports both error kinds.
        Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)
        Ocultar_Tela(Me._Espera_Circular, 300, 0, True, Nothing, False, Nothing)

    End Sub

    ''' <summary>
    ''' Opens the client search, building it on first use, after growing this screen to the search's
    ''' minimum size.
    ''' </summary>
    Private Sub Cliente_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Cliente_Busca.Clicou_Lupa

        ' The setup below runs only on the first click; later clicks reuse the instance and only
        ' pass the current Cliente_Busca text.
        If _Pesquisa_Cliente Is Nothing Then
            _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca",
                                                                                                                        {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                                        "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome",
                                                                                                                        New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                                                                        S9_Ambiente.Ambiente.Versao_Shop.Completa, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

            ' The filter keeps customers only, with every other party type switched off.
            With _Pesquisa_Cliente.Controlador.Controlador_Filtro
                .Tipo_Cliente = True
                .Tipo_Comissionado = False
                .Tipo_Fornecedor = False
                .Tipo_Revendedor = False
                .Tipo_Funcionario = False
                .Tipo_Outros = False

                ' Three records per search page.
                .Registros_Pagina = 3
            End With

            ' Photos are fetched only while the complete template is active and are turned off
            ' when the user switches to another template.
            AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send, Nome_Template)
                                                               _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = If(Nome_Template = "Busca_Completa_CliFor", True, False)
                                                           End Sub

            ' Applies the same photo rule to the layout the search opens with, since no
            ' template-change event has fired yet.
            _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = If(_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor", True, False)

            With _Pesquisa_Cliente
                .MinHeight = 532
                .MinWidth = 908
            End With

        End If

        ' The screen grows to the search's minimum size (908 by 532) before the search opens.
        ' The window is resized only when it is a JaltaRioJanela_Host.
        Dim Duracao As Integer = 100
        Dim JanelaResponsavel As Window = Me.Janela_Responsavel
        Dim TargetElement As FrameworkElement = Me

        ' The height and width animations each last 100 and start together. When the height
        ' finishes it fixes Height and sets the host window's width; when the width finishes it
        ' opens the search and sets the host window's height.
        Modulo_Animacoes.Animar_Altura(TargetElement,
                                       CInt(TargetElement.ActualHeight),
                                       CInt(_Pesquisa_Cliente.MinHeight),
                                       Nothing,
                                       Duracao, 0,
                                       Sub()
                                           TargetElement.Height = _Pesquisa_Cliente.MinHeight
                                           If TypeOf JanelaResponsavel Is JaltaRioControls.JaltaRioJanela_Host Then
                                               JanelaResponsavel.Width = _Pesquisa_Cliente.MinWidth
                                           End If
                                       End Sub, False)

        Modulo_Animacoes.Animar_Largura(TargetElement,
                                        CInt(TargetElement.ActualWidth),
                                        CInt(_Pesquisa_Cliente.MinWidth),
                                        Nothing,
                                        Duracao, 0,
                                        Sub()
                                            ' The search is opened fully transparent and then
                                            ' faded in with the same duration, so it appears after
                                            ' the resize instead of popping in.
                                            _Pesquisa_Cliente.Opacity = 0
                                            _Pesquisa_Cliente.Abrir_Selecao(Me.Tela_Raiz,
                                                                            Me.Tela_Em_Si,
                                                                            Me.Tabelas_Preco,
                                                                            Me.Cliente_Busca.Text,
                                                                            New Thickness(10, 10, 10, 10),
                                                                            Me.Cliente_Busca,
                                                                            False, True, True, True, True)

                                            JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Cliente, Duracao, 0, Nothing, True)

                                            TargetElement.Width = _Pesquisa_Cliente.MinWidth
                                            If TypeOf JanelaResponsavel Is JaltaRioControls.JaltaRioJanela_Host Then
                                                JanelaResponsavel.Height = _Pesquisa_Cliente.MinHeight
                                            End If
                                        End Sub, False)

    End Sub


    ''' <summary>
    ''' Delegates branch selection to the filter's Detalhe_Filial, then finds the panel it placed in
    ''' Tela_Raiz and hooks this screen's resizing to that panel's load and unload.
    ''' </summary>
    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa

        CType(Me.Controlador.Filtro.Detalhe_Filial, Detalhes_Sub_Tabela(Of Filiais, Detalhe_Sub_Tabela_Padrao)).Selecionar(
                                                                                                                                Me.Tela_Raiz,
                                                                                                                                Me.Tela_Em_Si,
                                                                                                                                "Filiais - Busca", Me.Cliente_Busca,
                                                                                                                                Nothing, Me.Filial_Busca.Text,
                                                                                                                                Nothing, Nothing, Nothing, "Nome",
                                                                                                                                Nothing, Nothing,
                                                                                                                                New Thickness(0, 0, 0, 0),
                                                                                                                                Me.Filial_Busca, False, False,
                                                                                                                                S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro,
                                                                                                                                Nothing, 0, True, True, True, "")


        ' Picks the first child of Tela_Raiz whose runtime type is exactly Tela_Busca_Basicos(Of
        ' Filiais, Filiais); a subclass would not match.
        Dim Pesquisa_Tela_Busca As Tela_Busca_Basicos(Of Filiais, Filiais) = CType(
                                                                                                                            System.Linq.Enumerable.FirstOrDefault(
                                                                                                                                System.Linq.Enumerable.Select(
                                                                                                                                    System.Linq.Enumerable.Where(
                                                                                                                                        System.Linq.Enumerable.Select(Of Object, UIElement)(
                                                                                                                                            System.Linq.Enumerable.Cast(Of Object)(Me.Tela_Raiz.Children), Function(telas) CType(telas, UIElement)
                                                                                                                                        ), Function(telas) telas.GetType() = GetType(Tela_Busca_Basicos(Of Filiais, Filiais))
                                                                                                                                    ), Function(telas) telas
                                                                                                                                )
                                                                                                                            ), Tela_Busca_Basicos(Of Filiais, Filiais))

        ' When no such panel is found, no resize handlers are attached and the screen keeps its
        ' size.
        If Pesquisa_Tela_Busca IsNot Nothing Then

            Dim JanelaFilial As Window = Me.Janela_Responsavel
            Dim ElementoFilial As FrameworkElement = Me

            ' On unload the screen shrinks back to Tela_Raiz's minimum size; the host window is
            ' not resized here.
            AddHandler Pesquisa_Tela_Busca.Unloaded, Sub()
                                                         Modulo_Animacoes.Animar_Altura(ElementoFilial,
                                                                                        CInt(ElementoFilial.ActualHeight),
                                                                                        CInt(Me.Tela_Raiz.MinHeight),
                                                                                        Nothing,
                                                                                        100, 0,
                                                                                        Sub()
                                                                                            ElementoFilial.Height = Me.Tela_Raiz.MinHeight
                                                                                        End Sub, True)
                                                         Modulo_Animacoes.Animar_Largura(ElementoFilial,
                                                                                         CInt(ElementoFilial.ActualWidth),
                                                                                         CInt(Me.Tela_Raiz.MinWidth),
                                                                                         Nothing,
                                                                                         100, 0,
                                                                                         Sub()
                                                                                             ElementoFilial.Width = Me.Tela_Raiz.MinWidth
                                                                                         End Sub, True)
                                                     End Sub

            ' Target size is a fixed base plus the panel's padding; with 10 on every side that
            ' gives 392 + 20 = 412 high and 508 + 20 = 528 wide.
            Dim AlturaPadrao As Decimal = CType(392 + (Pesquisa_Tela_Busca.Padding.Top + Pesquisa_Tela_Busca.Padding.Bottom), Decimal)
            Dim LarguraPadrao As Decimal = CType(508 + (Pesquisa_Tela_Busca.Padding.Right + Pesquisa_Tela_Busca.Padding.Left), Decimal)

            ' On load the screen grows to that size. The height callback sets the host window's
            ' width and the width callback sets its height, matching the client search.
            AddHandler Pesquisa_Tela_Busca.Loaded, Sub()
                                                       Modulo_Animacoes.Animar_Altura(ElementoFilial,
                                                                                      CInt(ElementoFilial.ActualHeight),
                                                                                      CInt(AlturaPadrao),
                                                                                      Nothing,
                                                                                      100, 0,
                                                                                      Sub()
                                                                                          ElementoFilial.Height = AlturaPadrao
                                                                                          If TypeOf JanelaFilial Is JaltaRioControls.JaltaRioJanela_Host Then JanelaFilial.Width = LarguraPadrao
                                                                                      End Sub, False)
                                                       Modulo_Animacoes.Animar_Largura(ElementoFilial,
                                                                                       CInt(ElementoFilial.ActualWidth),
                                                                                       CInt(LarguraPadrao),
                                                                                       Nothing,
                                                                                       100, 0,
                                                                                       Sub()
                                                                                           ElementoFilial.Width = LarguraPadrao
                                                                                           If TypeOf JanelaFilial Is JaltaRioControls.JaltaRioJanela_Host Then JanelaFilial.Height = AlturaPadrao
                                                                                       End Sub, False)
                                                   End Sub

        End If

    End Sub

    ''' <summary>
    ''' Receives the client search result. It restores the screen size first, so a cancelled search
    ''' also shrinks back.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For) Handles _Pesquisa_Cliente.Terminou_Pesquisa
        Dim Velocidade As Decimal = 100

        Dim Janela As Window = Me.Janela_Responsavel
        Dim ElementoPesquisa As FrameworkElement = Me
        ' Both animations shrink to Tela_Raiz's minimum size and run before the cancel check.
        Modulo_Animacoes.Animar_Altura(ElementoPesquisa,
                                       CInt(ElementoPesquisa.ActualHeight),
                                       CInt(Me.Tela_Raiz.MinHeight),
                                       Nothing,
                                       CInt(Velocidade), 0,
                                       Sub()
                                           ElementoPesquisa.Height = Me.Tela_Raiz.MinHeight
                                       End Sub, True)

        Modulo_Animacoes.Animar_Largura(ElementoPesquisa,
                                        CInt(ElementoPesquisa.ActualWidth),
                                        CInt(Me.Tela_Raiz.MinWidth),
                                        Nothing,
                                        CInt(Velocidade), 0,
                                        Sub()
                                            ElementoPesquisa.Width = Me.Tela_Raiz.MinWidth
                                        End Sub, True)

        ' A cancelled search leaves the client filter unchanged.
        If Cancelado Then Exit Sub

        ' All three values are written with Desabilita_Buscas set to True, which is reset to False
        ' after the last one; new assignments must stay inside that pair. Ordem is stored as the
        ' saved value, Codigo as the key and Nome as the text shown.
        With CType(Controlador.Filtro.Detalhe_Cli_For, Detalhes_Sub_Tabela(Of Cli_For, Detalhe_Sub_Tabela_Padrao))
            .Desabilita_Buscas = True

            .Valor_Salvar = Entidade_Selecionada.Ordem

            .Valor_Chave = Entidade_Selecionada.Codigo
            .Valor_Detalhe = Entidade_Selecionada.Nome

            .Desabilita_Buscas = False
        End With
    End Sub

#End Region


#Region "Controle de Tela"

    ''' <summary>
    ''' Handles the screen's shortcut keys. Handled is set first and cleared only for keys not
    ''' listed, so those keep their normal routing.
    ''' </summary>
    Private Sub Tela_Atualiza_Valores_Conta_Caderno_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
                Exit Select

            Case Key.Escape
                ' Escape closes the screen only while the control buttons are enabled.
                If Me.Botoes_Controle_Tela.IsEnabled Then Me.Botoes_Controle_Tela.Fechar()
                Exit Select

            ' F2 takes the same path as a click and is ignored while the button is disabled.
            Case Key.F2
                If Me.B_Atualizar_Contas.IsEnabled Then B_Atualizar_Contas_Click()

            Case Else
                e.Handled = False
        End Select

    End Sub

    ''' <summary>
    ''' Gives initial focus to the branch field.
    ''' </summary>
    Private Sub Tela_Atualiza_Valores_Conta_Caderno_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method lives per instance, so focus is set only on this
        ' screen's first Loaded and not when it is loaded again.
        Static Ja_Carregado As Boolean = False

        If Ja_Carregado Then Return
        Ja_Carregado = True

        Filial_Busca.Focus()

    End Sub

    ''' <summary>
    ''' Shows the help popup for this screen.
    ''' </summary>
    Private Sub B_Ajuda_Atualizar_Conta_Cad_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Atualizar_Conta_Cad.MouseUp
        Static _Ajuda As Ajuda_Conta_Caderno_Atualizar_Contas

        ' A new popup is built only when none exists or the last one is closed, so repeated clicks
        ' never stack popups.
        If _Ajuda Is Nothing OrElse _Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _Ajuda = New Ajuda_Conta_Caderno_Atualizar_Contas()
            _Ajuda.Mostrar(Me, Me.B_Ajuda_Atualizar_Conta_Cad, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Acoplado receives the event's Handled value as it stands when this preview handler runs.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        Me.Acoplado = e.Handled
    End Sub

#End Region

End Class

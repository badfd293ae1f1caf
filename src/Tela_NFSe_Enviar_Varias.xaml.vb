' A docked WPF screen that lists service invoices (NFS-e) for a date range and client, and lets
' the user send, query the return for, print and e-mail them. The filter fields bind through
' DataContext to a Classe_Movimento_NFSe controller, which the send, e-mail and print steps share.
' A search shows a circular wait overlay that is hidden when the controller raises
' Busca_Concluida, or right away if the search throws. Grid selection is copied into the
' controller's Item_Selecionado and Lista_Selecionada, and the e-mail and print actions read
' those. E-mailing pops the selected notes off a stack and opens one e-mail panel per note,
' chaining the next when the previous one unloads.
Imports S9_Funcoes.Dialogo
Imports System.Windows.Controls
Imports System.Windows
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados


Partial Public Class Tela_NFSe_Enviar_Varias
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Classes e Controlador"

    ''' <summary>
    ''' Assigned once in the constructor; F1 help and Grava_Log use it to identify this screen.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs

    ''' <summary>
    ''' Declared WithEvents so that _Controlador_Busca_Concluida receives Busca_Concluida; assigning
    ''' a new controller through the Controlador setter moves that handler to the new object.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Movimento_NFSe

#End Region

#Region "Telas"

    ''' <summary>
    ''' Recreated on every magnifier click; WithEvents lets _Pesquisa_Cliente_Terminou_Pesquisa
    ''' receive Terminou_Pesquisa from whichever instance is current.
    ''' </summary>
    Private WithEvents _Pesquisa_Cli_For As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.Cli_For, S9_Classes.Classe_Cli_For, Tela_Cli_For)

#End Region

#Region "Controladores"

    Public Property Controlador() As Classe_Movimento_NFSe
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Movimento_NFSe)
            _Controlador = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only auto-property whose backing field B_Email_Click sets, so each e-mail run gets a
    ''' fresh e-mail controller built on the current Controlador.
    ''' </summary>
    Public ReadOnly Property Controlador_Email() As Classe_Movimento_Envio_Email_NFSe

#End Region

#Region "Usercontrol Enviar"
    ''' <summary>
    ''' Enviar_Nota replaces this instance on every send, so the controls configured there belong to
    ''' the new panel and not to this initial one.
    ''' </summary>
    Private WithEvents _UC_Enviar_NFSe As New Tela_Enviar_NFSe(Tela_Raiz, Tela_em_Si, Nothing)
#End Region

    ''' <summary>
    ''' Where focus goes when the wait overlay closes; the first completed search falls back to
    ''' Button_Pesquisar.
    ''' </summary>
    Private Objeto_Foco_Pesquisa As Control = Nothing

    ''' <summary>
    ''' Buscar_Dados and the Busca_Concluida handler share this field, so the overlay that gets
    ''' hidden is the same one that was shown.
    ''' </summary>
    Private Espera As Espera_Circular

#Region "Publico"

    ''' <summary>
    ''' Selects the grid tag suffix in the constructor and the log screen in Gravar_Log_V2.
    ''' </summary>
    Private Property Tipo As Enumerador.Movimento.Tipo_Movimento

#End Region

#Region "Construtor"

    ''' <summary>
    ''' The controller is created before DataContext is set, so bindings resolve against a live
    ''' object from the first layout pass.
    ''' </summary>
    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        'Cria o Objeto
        _Controlador = New Classe_Movimento_NFSe

        'Escreve o nome da tela
        Cab_Nome.Text += " (Saída)"

        Tela_Enum = Enumerador.Tela_Origem_Logs.Item_Movimento_Enviar_Varias_NFSe

        Me.Tipo = Tipo

        ' All XAML bindings on this screen resolve against the NFS-e controller, including the
        ' filters and the grid source.
        Me.DataContext = Controlador

        ' Or evaluates both sides, and either condition (retail edition or no NFe licence) locks
        ' the screen; Button_Pesquisar stays enabled, so clicking it shows the reason.
        If S9_Ambiente.Ambiente.Sistema.Instancia.Versao_ACP_Rodando = S9_Ambiente.Ambiente.Versao_Shop.Varejo Or Ambiente.NFe.Tem_NFe = False Then

            B_Enviar.IsEnabled = False
            B_Email.IsEnabled = False
            B_Imprimir.IsEnabled = False
            Me.TextBox_Cliente_Codigo.IsEnabled = False
            Me.TextBox_Cliente_Nome.IsEnabled = False

            Me.Date_Data_Inicial.IsEnabled = False
            Me.Date_Data_Final.IsEnabled = False

            Me.Combo_Tipo.IsEnabled = False
            Me.TextBox_Sequencia.IsEnabled = False

        End If

        ' The grid tag combines the grid name with the name of the Tipo enum value, which keys
        ' this grid per movement type.
        DataGrid_NFe.Tag = DataGrid_NFe.Name & "_" & JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Tipo)
    End Sub

#End Region

#Region "Privado"
    ''' <summary>
    ''' When no control is given to take focus back, the close callback moves focus to the next
    ''' element in tab order so it does not stay on the closed dialog.
    ''' </summary>
    Public Sub Exibir_Dialogo(ByVal Titulo As String, ByVal Mensagem As String, Optional ByVal Retorno_Foco As UIElement = Nothing, Optional Dialogo_Erro As Boolean = False)

        Dialogo.Exibir(Tela_Raiz, Tela_em_Si, Titulo, Mensagem, Nothing, Nothing, False, String.Empty, Tamanhos_Dialogo_Modal.Busca_Media, Nothing, Retorno_Foco,
                       Sub()
                           If Retorno_Foco Is Nothing Then Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                       End Sub, "", TextAlignment.Center, Dialogo_Erro, True, False)

    End Sub

    ''' <summary>
    ''' On success the overlay stays visible, because the Busca_Concluida handler hides it. Only the
    ''' failure path hides it here, since no completion event is guaranteed after an exception.
    ''' </summary>
    Private Sub Buscar_Dados()
        Try

            Espera = New S9_Funcoes.Espera_Circular

            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            Controlador.Atualiza_Lista_NFSe()

        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, Nothing, False)
            S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Espera, 300, 0, True, Nothing, False, Nothing)
        End Try


    End Sub

    ''' <summary>
    ''' Opens a fresh send panel bound to this screen's controller, so the send works on the
    ''' controller's current list and selection. The panel's DANFE and e-mail buttons are hidden
    ''' because this screen offers those actions itself.
    ''' </summary>
    Private Sub Enviar_Nota()

        Try

            Me._UC_Enviar_NFSe = New Tela_Enviar_NFSe(Me.Tela_Raiz, Me.Tela_em_Si, S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.Nota_Fiscal_Servico)
            _UC_Enviar_NFSe.B_Danfe.Visibility = Windows.Visibility.Collapsed
            _UC_Enviar_NFSe.B_Email.Visibility = Windows.Visibility.Collapsed
            _UC_Enviar_NFSe.Height = 200

            ' Error list and message are reset before the panel opens, so the panel shows only the
            ' outcome of this send.
            Controlador.Lista_Erros.Clear()

            Controlador.Mensagem = "Buscando informações da NFSe"

            Me._UC_Enviar_NFSe.Controlador = Controlador

            ' Tela_Enviada is passed as the callback for when the send panel is closed.
            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Me._UC_Enviar_NFSe, Me.Tela_Raiz, Me.Tela_em_Si, True, 300, 0, True, AddressOf Tela_Enviada, Nothing, True, Nothing)

        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, B_Enviar, False)
        End Try

    End Sub

#Region "Dialogo Imprimir Autorizadas"

    Private WithEvents _Dialogo_Imprimir_Autorizadas As S9_Funcoes.Dialogo

    ''' <summary>
    ''' Prints unless the user chose "Não"; any other button choice leads to Imprimir_Autorizadas.
    ''' </summary>
    Private Sub Dialogo_Imprimir_Autorizadas(sender As Object, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Imprimir_Autorizadas.Dialogo_Concluido
        If _Dialogo_Imprimir_Autorizadas.Botao_Selecionado = "Não" Then Exit Sub
        Imprimir_Autorizadas()
    End Sub

    ''' <summary>
    ''' Only builds the Sim/Não dialog; the answer arrives asynchronously through Dialogo_Concluido,
    ''' handled by Dialogo_Imprimir_Autorizadas.
    ''' </summary>
    Private Sub Exibir_Dialogo_Imprimir_Notas_Autorizadas()

        _Dialogo_Imprimir_Autorizadas = _
        New S9_Funcoes.Dialogo(Tela_Raiz, Tela_em_Si, "Atenção", "A(s)s NF-e(s) foi(ram) enviada(s). Deseja imprimir automaticamente o(s) Danfe(s) da(s) que foi(ram) autorizada(s)?", _
                        New String() {"Sim", "Não"},
                        New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Busca_Media, Nothing, Button_Pesquisar, False, "", True, False)

    End Sub

#End Region


#End Region

#Region "Publico"

    ''' <summary>
    ''' Checks run in a fixed order: edition, licence, required end date, then start date not after
    ''' end date. The first failure shows a dialog and stops the search.
    ''' </summary>
    Private Sub Button_Consulta_Click(sender As Object, e As RoutedEventArgs) Handles Button_Pesquisar.Click

        If S9_Ambiente.Ambiente.Sistema.Instancia.Versao_ACP_Rodando = S9_Ambiente.Ambiente.Versao_Shop.Varejo Then

            S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Essa tela é exclusiva Corporate/Corporate Plus.", Button_Pesquisar, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Busca_Media)
            Exit Sub

        End If

        If Ambiente.NFe.Tem_NFe = False Then

            S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Licença para Nota Fiscal Eletrônica não encontrada.", Button_Pesquisar, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Busca_Media)
            Exit Sub

        End If

        Dim Msg As String

        Dim _Controle_Teste As Control = Nothing

        Try

            ' Only the end date is tested for Nothing here; the Campo_Obrigatorio_Branco handler
            ' below maps the field name back to its control.
            If Date_Data_Final.Data_Selecionada Is Nothing Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Data Final")
            ' For example, a start date of the 10th and an end date of the 5th marks
            ' Date_Data_Inicial with the message, and focus returns to it through _Controle_Teste.
            If (Date_Data_Inicial.Data_Selecionada > Date_Data_Final.Data_Selecionada) = True Then
                Msg = "O campo 'Data Inicial' não pode ser superior ao campo 'Data Final'. Favor corrigir."
                _Controle_Teste = Date_Data_Inicial
                Date_Data_Inicial.Mensagem_Erro = Msg
                Throw New Exception(Msg)
            End If

            ' Buscar_Dados catches its own exceptions, so the button comes back on after a failed
            ' search as well as a successful one.
            Button_Pesquisar.IsEnabled = False

            Buscar_Dados()

            Button_Pesquisar.IsEnabled = True

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Maps the field named in the exception to its date control, which gets the inline
            ' error text and receives focus when the dialog closes.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    _Controle_Teste = Date_Data_Inicial
                    Me.Date_Data_Inicial.Mensagem_Erro = ex.Message
                Case "Data Final"
                    _Controle_Teste = Date_Data_Final
                    Me.Date_Data_Final.Mensagem_Erro = ex.Message
            End Select

            Exibir_Dialogo("Atenção", ex.Message, _Controle_Teste, False)

        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, _Controle_Teste, False)
        End Try

    End Sub

    ''' <summary>
    ''' The dock/undock button is hidden while the fiscal module is running. Focus starts on the
    ''' client code box.
    ''' </summary>
    Private Sub Tela_Carregada() Handles Me.Loaded

        If S9_Ambiente.Ambiente.Fiscal.Geral.Executando_Fiscal Then Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False

        Me.TextBox_Cliente_Codigo.Focus()

    End Sub

    Private Sub Tela_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front and released only in Case Else, so F1, F11 and Escape do not
        ' bubble to parent screens.
        e.Handled = True

        Select Case e.Key

            Case Key.F1

                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F11

                ' F11 behaves like the search button and is ignored while a search has it
                ' disabled.
                If Me.Button_Pesquisar.IsEnabled Then Button_Consulta_Click(Nothing, Nothing)

            Case Key.Escape

                If Me.Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Button_Enviar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Enviar.Click

        Enviar_Nota()

    End Sub

    ''' <summary>
    ''' When the "Nome" column is sorted by code or by name, the cell template switches to the one
    ''' that highlights the field being sorted on.
    ''' </summary>
    Private Sub DataGrid_NFe_Alterou_Ordenacao(sender As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_NFe.Alterou_Ordenacao
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim Col_Template As JaltaRioDataGridColuna_Template

            If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
                Col_Template = e.Coluna

                Select Case e.Coluna.Header


                    Case "Nome"
                        Select Case e.SortMemberPath
                            Case "Cli_For_Codigo"
                                Col_Template.CellTemplate = Me.FindResource("Template_Cli_For_Destaque_Codigo")
                            Case "Cli_For_Nome"
                                Col_Template.CellTemplate = Me.FindResource("Template_Cli_For_Destaque_Nome")
                        End Select
                End Select
            End If
        End If
    End Sub

#Region "Versão V2"

    ''' <summary>
    ''' Item_Selecionado is the grid's primary item, and Lista_Selecionada is cleared and refilled
    ''' so it always equals the full current selection, including the empty case.
    ''' </summary>
    Private Sub DataGrid_NFe_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGrid_NFe.SelectionChanged
        Controlador.Item_Selecionado = DataGrid_NFe.SelectedItem

        Controlador.Lista_Selecionada.Clear()

        If DataGrid_NFe.SelectedItems.Count > 0 Then
            Controlador.Lista_Selecionada.AddRange(DataGrid_NFe.SelectedItems.ToObservableCollection(Of S9_Classe_Dados.View_Movimento_Resumo_NFSe))
        End If

    End Sub

    ''' <summary>
    ''' Three gates in order: Corporate Plus, at least one selected note, and every selected note
    ''' having a verification code. One note without a code blocks the whole batch.
    ''' </summary>
    Private Sub B_Email_Click(sender As Object, e As RoutedEventArgs) Handles B_Email.Click

        If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate_Plus = False Then
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Essa função é exclusiva da versão Corporate Plus.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Busca_Media, Nothing, B_Email, Nothing, "", TextAlignment.Center, False, False, False)
            Exit Sub
        End If

        If Controlador.Lista_Selecionada.Count = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Selecione ao menos uma NFS-e para enviar e-mail.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Busca_Media, Nothing, B_Email, Nothing, "", TextAlignment.Center, False, False, False)
            Exit Sub
        End If

        If (From F In Controlador.Lista_Selecionada Where String.IsNullOrEmpty(F.Codigo_Verificacao)).Count > 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Não é possível enviar e-mail de uma nota não autorizada.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Busca_Media, Nothing, B_Email, Nothing, "", TextAlignment.Center, False, False, False)
            Exit Sub
        End If

        ' Stack's constructor pushes in list order, so notes are popped last-first; for a
        ' selection [A, B, C], the panels open for C, then B, then A.
        Dim Itens As Stack(Of S9_Classe_Dados.View_Movimento_Resumo_NFSe) = New Stack(Of S9_Classe_Dados.View_Movimento_Resumo_NFSe)(Controlador.Lista_Selecionada)

        _Controlador_Email = New Classe_Movimento_Envio_Email_NFSe(Controlador)

        Exibir_Tela_Enviar_Email(Itens)

    End Sub

    ''' <summary>
    ''' Precondition: Itens is not empty, because Pop throws on an empty stack. B_Email_Click
    ''' guarantees at least one item, and the Unloaded handler recurses only when Count &gt; 0.
    ''' </summary>
    Private Sub Exibir_Tela_Enviar_Email(ByVal Itens As Stack(Of S9_Classe_Dados.View_Movimento_Resumo_NFSe))
        Dim Item_Selecionado As S9_Classe_Dados.View_Movimento_Resumo_NFSe
        Dim UC_Email_NFSe As UC_Movimento_Enviar_Email_NFSe

        Item_Selecionado = Itens.Pop

        ' The e-mail panel takes its note from Controlador.Item_Selecionado, so this overwrites
        ' the grid's selection with each note in turn.
        Controlador.Item_Selecionado = Item_Selecionado

        UC_Email_NFSe = New UC_Movimento_Enviar_Email_NFSe(Me.Tela_Raiz, Me.Tela_em_Si, Me.Controlador)

        AddHandler UC_Email_NFSe.Unloaded,
        Sub()
            ' If the user cancels one panel, the rest of the stack is dropped and no further
            ' panels open.
            If UC_Email_NFSe.Cancelado Then Exit Sub

            If Itens.Count > 0 Then
                Exibir_Tela_Enviar_Email(Itens)
            End If

        End Sub

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(UC_Email_NFSe, Tela_Raiz, Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

#End Region

#Region "Função de busca sem alteração"
    ''' <summary>
    ''' Opens the client search pre-filtered to clients only, starting from the text already typed
    ''' in the code box.
    ''' </summary>
    Private Sub Cliente_Clicou_Lupa(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles TextBox_Cliente_Codigo.Clicou_Lupa

        _Pesquisa_Cli_For = New S9_Telas.Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.Cli_For, S9_Classes.Classe_Cli_For, S9_Telas.Tela_Cli_For)(
        "Cliente - Busca",
        New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
        "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome",
        New CustomerSupplierSearchFilterView,
        Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
        S9_Ambiente.Ambiente.Versao_Shop.Varejo,
        New Classe_Cli_For(False, False),
        Nothing, Nothing, "", Nothing
        )

        ' The second = is a comparison, so photo lookup is on only when the initial layout is the
        ' full one; the Alterou_Template handler keeps it in step when the user switches layouts.
        _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = _Pesquisa_Cli_For.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Cli_For.Controlador.Controlador_Filtro

            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False

        End With

        AddHandler _Pesquisa_Cli_For.Alterou_Template,
                   Sub(ByVal send As Object, ByVal Nome_Template As String)
                       _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                   End Sub

        _Pesquisa_Cli_For.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_em_Si, TextBox_Cliente_Codigo, TextBox_Cliente_Codigo.Text, Nothing, TextBox_Cliente_Codigo, False, True, True, True, True)

    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As S9_Classe_Dados.Cli_For) Handles _Pesquisa_Cli_For.Terminou_Pesquisa

        If Cancelado = True Then Exit Sub

    End Sub
#End Region

    Private Sub _Controlador_Busca_Concluida() Handles _Controlador.Busca_Concluida

        If Objeto_Foco_Pesquisa Is Nothing Then Objeto_Foco_Pesquisa = Me.Button_Pesquisar

        ' The focus target is read when the overlay finishes hiding, so whatever
        ' Objeto_Foco_Pesquisa holds at that moment receives focus.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Espera, 300, 0, True, Function() Objeto_Foco_Pesquisa.Focus(), False, Nothing)

    End Sub

    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Funcoes_Util_Dados.Tipo_Log)
        ' Writes a simple movement-module log entry tagged with this screen's Tela_Enum and the
        ' current branch.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Movimento, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Simples, Descricao, 0, 0, "", Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

    ''' <summary>
    ''' The local Tela_Enum shadows the screen property and picks the e-mail log screen for
    ''' Envio_De_Email_NFSe; every other Tipo is logged as the link screen.
    ''' </summary>
    Private Sub Gravar_Log_V2(ByVal Mensagem_Log As String)

        Dim Tela_Enum As S9_Classe_Dados.Util.Log.Enum.Telas

        If Tipo = Enumerador.Movimento.Tipo_Movimento.Envio_De_Email_NFSe Then

            Tela_Enum = S9_Classe_Dados.Util.Log.Enum.Telas.NA_Tela_de_Enviar_E_Mail_de_NFS_e

        Else

            Tela_Enum = S9_Classe_Dados.Util.Log.Enum.Telas.NA_Tela_de_Gerar_Link_da_NFS_e

        End If

        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimentação, _
                                              Tela_Enum, _
                                              S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Alterou, _
                                              Mensagem_Log)


    End Sub

    ''' <summary>
    ''' Shows the fiscal notes panel in a borderless, transparent modal window centred on screen.
    ''' The close handler must be attached before ShowDialog, because ShowDialog blocks until
    ''' Fechou_Tela closes the window.
    ''' </summary>
    Private Sub Exibir_Tela_Observacoes(ByVal Controlador_Movimento As Classe_Movimento)

        Dim UC_Observacoes As UC_Movimento_Obs_Fiscais
        Dim WindowPai As Window

        ' The panel's bindings look for Controlador_Movimento on the DataContext, so a minimal
        ' Tela_Movimento_Fake holder provides it.
        UC_Observacoes = New UC_Movimento_Obs_Fiscais(Controlador_Movimento) With {.DataContext = New Tela_Movimento_Fake With {.Controlador_Movimento = Controlador_Movimento}}

        WindowPai = New Window
        WindowPai.Content = UC_Observacoes
        WindowPai.AllowsTransparency = True
        WindowPai.WindowStyle = WindowStyle.None
        WindowPai.Background = Media.Brushes.Transparent
        WindowPai.WindowStartupLocation = WindowStartupLocation.CenterScreen

        AddHandler UC_Observacoes.Fechou_Tela,
            Sub()

                WindowPai.Close()

            End Sub

        WindowPai.ShowDialog()

    End Sub

    Private Async Sub B_Retorno_Click(sender As Object, e As RoutedEventArgs) Handles B_Retorno.Click
        Try
            Controlador.Retorno()
            ' An empty Lista_Erros gives the confirmation text; otherwise each error is shown on
            ' its own line.
            Exibir_Dialogo("Atenção", If(Controlador.Lista_Erros.Count = 0, "Retorno consultado.", String.Join(vbNewLine, Controlador.Lista_Erros)), B_Retorno)
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, B_Retorno)
        End Try
    End Sub

    ''' <summary>
    ''' Works on the single primary selection only; use Imprimir_Autorizadas for a batch.
    ''' </summary>
    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click
        Try
            If Controlador.Item_Selecionado Is Nothing Then Throw New Exception("Selecione uma NFS-e.")
            Controlador.Gerar_Danfe(Controlador.Item_Selecionado.Ordem_Movimento, "")
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, B_Imprimir)
        End Try
    End Sub

    ''' <summary>Opens each authorised note of the selection (or the current one) at the city's portal.</summary>
    Private Sub Imprimir_Autorizadas()
        ' A multi-selection takes precedence over the single item; with nothing selected, the
        ' Where leaves an empty list and the loop does nothing.
        Dim Notas = If(Controlador.Lista_Selecionada.Count > 0, Controlador.Lista_Selecionada.ToList(), {Controlador.Item_Selecionado}.Where(Function(N) N IsNot Nothing).ToList())
        Try
            ' Only notes with Situacao "A" are printed. The Try wraps the whole loop, so the first
            ' failure stops the remaining notes.
            For Each Nota In Notas.Where(Function(N) N.Situacao = "A")
                Controlador.Gerar_Danfe(Nota.Ordem_Movimento, "")
            Next
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, Button_Pesquisar)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Minimal DataContext holder that exposes the movement controller to the observations panel in
    ''' Exibir_Tela_Observacoes.
    ''' </summary>
    Private Class Tela_Movimento_Fake

        Public Property Controlador_Movimento As Classe_Movimento

    End Class

End Class

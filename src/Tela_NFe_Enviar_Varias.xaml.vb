' Lists the NF-e movements of one direction (entry or exit), filtered by client and date range,
' and lets the user send, export, preview, print, e-mail, query, cancel or edit volumes for the
' rows selected in the grid. Grid selection is copied into the shared Classe_Movimento_NFe
' controller as Item_Selecionado and Lista_Selecionada, and every action reads those two values.
' Each action opens a sub-screen through Modulo_Animacoes.Exibir_Tela and passes it the same
' controller. A search shows a wait overlay, which is hidden when the controller raises
' Pesquisa_Concluida, and focus then goes to Objeto_Foco_Pesquisa. Closing the send or cancel
' screen runs the search again, so the list shows the notes' new states.
Imports S9_Classes

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media

Imports S9_Ambiente.Enumerador.Movimento

Imports S9_Classe_dados
Imports S9_Classe_Dados.View_Classificacao_Real_Virtual

Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Arquivos_Ajuda
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados

Imports JaltaRioControls
Imports JaltaRioControls.JaltaRioDataGrid
Imports S9_Utilitarios_Dados.Classe_Detalhes_Sub_Tabela
Imports S9_Classe_Dados.Formas_Pagamento_NFce
Imports S9_Classe_Dados.Detalhes_Autorizar_Download_NFe

Imports JaltaRio_Funcoes.Observable

Imports S9_Classe_Dados.Cli_For_Totais

Public Class Tela_NFe_Enviar_Varias
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Set only in the constructor, from Tipo. F1 help and the older Grava_Log use it to pick the
    ''' entry or exit screen.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs

#Region "Variáveis do Objeto"

#Region "Controles"
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses for Chama_Tela_Data_Saida, Terminou_Enviar and
    ''' Pesquisa_Concluida attach to whichever controller is assigned through the Controlador
    ''' property.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Movimento_NFe
#End Region

#Region "Controles fora do XAML"
    ''' <summary>
    ''' These sub-screens are WithEvents fields so their closing handlers bind through Handles.
    ''' Assigning a new instance to a WithEvents field moves those handlers to it, which is why the
    ''' send and query screens can be recreated before every showing.
    ''' </summary>
    Private WithEvents _UC_Enviar_NFe As Tela_Enviar_NFe
    Private WithEvents _UC_Consulta_NFe As Tela_Consult_NFe
    ''' <summary>
    ''' Created only in B_Cancelar_Click, so its Fechou_Tela handler can fire only after a
    ''' cancellation screen has been opened.
    ''' </summary>
    Private WithEvents _UC_Cancelar_NFe As Tela_Cancelar_NFe
#End Region

#Region "Telas  de Busca"
    ''' <summary>
    ''' A new search screen is built on every magnifier click. Its Terminou_Pesquisa event writes
    ''' the chosen client into the controller's filter.
    ''' </summary>
    Private WithEvents _Pesquisa_Cli_For As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)
#End Region


    'Objeto que tera o foco apos fechar a pesquisa.
    Private Objeto_Foco_Pesquisa As System.Windows.Controls.Control

    'Objeto responsável por exibir o efeito de espera circular
    Private Espera As S9_Funcoes.Espera_Circular

#End Region


#Region "Propriedades"

#Region "Controladores"
    ''' <summary>
    ''' The setter writes the WithEvents field, so replacing the controller also moves the event
    ''' handlers declared with Handles _Controlador.
    ''' </summary>
    Public Property Controlador As Classe_Movimento_NFe
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Movimento_NFe)
            _Controlador = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Backed by _Tipo, which the constructor assigns. It is read by the log writer, the
    ''' configuration permission check and the name of the client search.
    ''' </summary>
    Private Property Tipo As S9_Ambiente.Enumerador.Movimento.Tipo_Movimento

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Builds the screen for one movement direction. Entrada adds " (Entrada)" to the header, hides
    ''' the configure-screen menu item and selects the entry log screen. Any other value is treated
    ''' as exit. The send and query sub-screens are created before InitializeComponent, but both are
    ''' rebuilt before each use.
    ''' </summary>
    Public Sub New(ByVal Tipo As S9_Ambiente.Enumerador.Movimento.Tipo_Movimento)

        _UC_Enviar_NFe = New Tela_Enviar_NFe(Tela_Raiz, Tela_em_Si, Identificacao_Documento.Nota_Fiscal)

        _UC_Consulta_NFe = New Tela_Consult_NFe(Tela_Raiz, Tela_em_Si, Identificacao_Documento.Nota_Fiscal)

        ' With no target set, the first search that completes returns focus to Button_Pesquisar
        ' (see _Controlador_Pesquisa_Concluida).
        Objeto_Foco_Pesquisa = Nothing

        InitializeComponent()

        ' Exibir_Tela_Observacoes is not named in any Handles clause, so it is attached by hand to
        ' this controller instance. It stays attached to this instance only, not to any later one.
        Controlador = New Classe_Movimento_NFe(Tipo)
        AddHandler Controlador.Exibir_Tela_Observacoes, AddressOf Exibir_Tela_Observacoes

        ' Only the exact Entrada value takes this branch. Every other Tipo gets the exit header
        ' and the exit log screen.
        If Tipo = S9_Ambiente.Enumerador.Movimento.Tipo_Movimento.Entrada Then
            Cab_Nome.Text &= " (Entrada)"
            Item_Menu_configurar_Tela.Visibility = Windows.Visibility.Collapsed

            _Tela_Enum = S9_Ambiente.Enumerador.Tela_Origem_Logs.Tela_NFe_Enviar_Varias_Entrada
        Else
            Cab_Nome.Text &= " (Saída)"
            _Tela_Enum = S9_Ambiente.Enumerador.Tela_Origem_Logs.Tela_NFe_Enviar_Varias_Saida
        End If

        'O tipo de movimento tem que ser definido antes do controlador
        Me._Tipo = Tipo
        ' The XAML bindings, such as the filter fields and the grid, read from the controller
        ' through this DataContext.
        Me.DataContext = Controlador

        'Controla se está liberado para enviar NF-e
        If S9_Ambiente.Ambiente.Sistema.Instancia.Versao_ACP_Rodando = S9_Ambiente.Ambiente.Versao_Shop.Shop Or Not S9_Ambiente.Ambiente.NFe.Tem_NFe Then
            ' The screen is locked when Versao_ACP_Rodando is Versao_Shop.Shop or no NF-e licence
            ' exists. Every action button and every filter field is disabled, and
            ' Button_Consulta_Click repeats the same two checks with its own dialogs.
            Me.B_Enviar.IsEnabled = False
            Me.B_Consultar.IsEnabled = False
            Me.B_Email.IsEnabled = False
            Me.B_Danfe.IsEnabled = False
            Me.B_Cancelar.IsEnabled = False

            'Filtro
            Me.TextBox_Cliente_Codigo.IsEnabled = False
            Me.TextBox_Cliente_Nome.IsEnabled = False
            Me.Date_Data_Inicial.IsEnabled = False
            Me.Date_Data_Final.IsEnabled = False
            Me.Combo_Tipo.IsEnabled = False
            Me.TextBox_Sequencia.IsEnabled = False

        End If


        ' The Tag joins the grid name, an underscore and the name read from Tipo, so the entry and
        ' exit screens give their grids different tags.
        DataGrid_NFe.Tag = DataGrid_NFe.Name & "_" & JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Tipo)
    End Sub

#End Region

#Region "Métodos"


    ''' <summary>
    ''' Metodo que exporta o XML para uso do suporte
    ''' </summary>
    Private Async Sub Exporta_XML_Suporte()
        ' A log entry is written only when the export reports success. It records the sequence of
        ' Item_Selecionado.
        If Exportar_XML_Selecionada(S9_Ambiente.Enumerador.Movimento.NFe.Tipo_XML.Suporte) Then
            Gravar_Log_V2("Exportou XML para suporte da NF-e de sequência " & Controlador.Item_Selecionado.Sequencia)
        End If
    End Sub

    ''' <summary>
    ''' Writes the XML (Tipo) of the selected note into the folder the user picks and says so; False when nothing was
    ''' written (what stopped it is shown).
    ''' </summary>
    Private Function Exportar_XML_Selecionada(Tipo As S9_Ambiente.Enumerador.Movimento.NFe.Tipo_XML) As Boolean
        Try
            If Controlador.Item_Selecionado Is Nothing Then Throw New Exception("Selecione uma NF-e para exportar.")
            ' When Exporta_XML returns an empty string, the function returns False without the
            ' confirmation dialog. Any exception, including the no-selection one, becomes a dialog
            ' and the function returns False.
            If Controlador.Exporta_XML(Tipo) = "" Then Return False
            ' Focus returns to B_Enviar after the confirmation.
            Exibir_Dialogo("Atenção", "Arquivo exportado.", B_Enviar)
            Return True
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, B_Enviar)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows a centred informational dialog (or an error dialog when Dialogo_Erro is True). When
    ''' Retorno_Foco is given, focus returns to it after the dialog.
    ''' </summary>
    Public Overloads Sub Exibir_Dialogo(ByVal Titulo As String, ByVal Mensagem As String, Optional ByVal Retorno_Foco As UIElement = Nothing, Optional ByVal Dialogo_Erro As Boolean = False)

        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_em_Si, Titulo, Mensagem, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao, Nothing, Retorno_Foco,
                                  Sub()
                                      ' With no element to return to, focus moves to the next
                                      ' element after the dialog, so the keyboard user is never
                                      ' left on the closed dialog.
                                      If IsNothing(Retorno_Foco) Then MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                  End Sub, "", TextAlignment.Center, Dialogo_Erro, True, False)
    End Sub

    ''' <summary>
    ''' Métodos que faz a busca dos dados com base no filtro selecionado.
    ''' </summary>
    Private Sub Buscar_Dados()
        ' A new overlay object is stored in Espera every time. _Controlador_Pesquisa_Concluida
        ' hides whatever Espera holds, so this field must refer to the overlay shown for the
        ' current search.
        Espera = New S9_Funcoes.Espera_Circular

        'Exibir a tela de espera
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        'Executa a pesquisa
        Controlador.Executa_Pesquisa_NFe()

    End Sub

    ''' <summary>
    ''' Métodos que exibe a tela de envio da NF-e
    ''' </summary>
    Private Sub Enviar_Nota(ByVal Somente_Exportar As Boolean)

        Try

            ' The checks run in this order: selection, then emit permission. Any failure is shown
            ' as a dialog focused on B_Enviar, and nothing opens.
            If Controlador.Item_Selecionado Is Nothing Then
                Throw New Exception("Selecione uma NF-e para exportar.")
            End If

            If Not Controlador.Controlador_Permissoes.NFE_PODE_EMITIR Then
                Throw New Exception("O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para enviar NF-e.")
            End If

            'Como o obj uc fica na tela e (somente no caso de varias NF-es) 
            'conhece-loses dois objetos tela a chance o de ficar travado é maior
            'para o seu destruimento colocamos uma nova instancia
            _UC_Enviar_NFe = New Tela_Enviar_NFe(Tela_Raiz, Tela_em_Si, Identificacao_Documento.Nota_Fiscal)

            ' The title changes only for an export. It reads "Visualizando Danfe" when the note
            ' was marked for preview. A plain send keeps the title Tela_Enviar_NFe sets itself.
            If Somente_Exportar Then
                If Controlador.Item_Selecionado.Marcada_Visualizacao Then
                    _UC_Enviar_NFe.Titulo.Text = "Visualizando Danfe"
                Else
                    _UC_Enviar_NFe.Titulo.Text = "Exportar para programa Externo"
                End If
            End If

            ' The DANFE and e-mail buttons are hidden, and the screen starts at 200 high.
            ' _Controlador_Terminou_Enviar raises it to 350 when the send produced errors.
            _UC_Enviar_NFe.B_Danfe.Visibility = Windows.Visibility.Collapsed
            _UC_Enviar_NFe.B_Email.Visibility = Windows.Visibility.Collapsed

            _UC_Enviar_NFe.Height = 200

            ' Earlier errors are cleared, so the Terminou_Enviar height check sees only the errors
            ' from this run.
            Controlador.Lista_Erros.Clear()

            Controlador.Mensagem = "Buscando informações da NFe"

            'Exibe uma aviso se a NF esta marcada para ser exportada
            If Controlador.Item_Selecionado.Situacao = "X" Then
                ' Only Item_Selecionado is checked for Situacao "X", which the dialog text
                ' describes as exported for an external program. Answering "Não" leaves before
                ' anything is shown.
                If S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Esta NF-e foi exportada para ser enviada por um programa externo." & vbNewLine &
                                                    "Se você já enviou por outro software NÃO deve continuar" & vbNewLine &
                                                    "Deseja continuar?", Me.B_Enviar, {"Sim", "Não"}, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao) = "Não" Then
                    Exit Sub
                End If
            End If

            ' The send screen works on the same controller, so its selection and error list are
            ' the ones filled here.
            _UC_Enviar_NFe.Controlador = Controlador

            ' The export writes the notes' XML into the folder the user chooses.
            Dim Pasta As String = Nothing
            ' A folder is asked for only on a real export. A preview keeps Pasta as Nothing. An
            ' empty answer from the folder chooser cancels the whole action.
            If Somente_Exportar AndAlso Not Controlador.Item_Selecionado.Marcada_Visualizacao Then
                Pasta = Classe_Movimento_NFe.Escolher_Pasta("Pasta onde gravar o XML das NF-e")
                If Pasta = "" Then Exit Sub
            End If

            ' The send screen shows the sending of the selected notes, which starts as it is shown.
            _UC_Enviar_NFe.B_Enviar_Nota.Visibility = Windows.Visibility.Collapsed
            ' Enviar_Selecionadas is the callback Exibir_Tela runs when the screen is shown. The
            ' manual send button is hidden because sending starts by itself.
            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_UC_Enviar_NFe, Tela_Raiz, Tela_em_Si, True, 300, 0, True, Sub() Enviar_Selecionadas(Somente_Exportar, Pasta), Nothing, True, Nothing)

        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, B_Enviar)
        End Try

    End Sub

    ''' <summary>
    ''' Sends (or exports to Pasta) the selected notes on the send screen; a note marked for preview shows its DANFE
    ''' instead. Once sent, the printing of the authorised notes' DANFE is offered.
    ''' </summary>
    Private Async Sub Enviar_Selecionadas(Somente_Exportar As Boolean, Pasta As String)
        ' The preview flag is cleared before printing, so the next send of this note goes the
        ' normal way. A preview prints through the send screen and writes no log entry.
        If Controlador.Item_Selecionado IsNot Nothing AndAlso Controlador.Item_Selecionado.Marcada_Visualizacao Then
            Controlador.Item_Selecionado.Marcada_Visualizacao = False
            _UC_Enviar_NFe.Imprimir_Danfe()
            Exit Sub
        End If
        ' The send is awaited before logging. The log lists the sequences of every selected note
        ' joined by ", ", for example "Enviou NF-e de sequência 12, 15".
        Await Controlador.Enviar_NFe_Selecionadas(Somente_Exportar, Pasta)
        Gravar_Log_V2(If(Somente_Exportar, "Exportou", "Enviou") & " NF-e de sequência " & String.Join(", ", Controlador.Lista_Selecionada.Select(Function(N) N.Sequencia)))
        ' This test runs after the await, so it reads the states left by the send. The print offer
        ' appears only after a real send, and only when at least one selected note has Situacao
        ' "A".
        If Not Somente_Exportar AndAlso Controlador.Lista_Selecionada.Any(Function(N) N.Situacao = "A") Then Exibir_Dialogo_Imprimir_Notas_Autorizadas()
    End Sub

#Region " Dialogo Imprimir "
    ''' <summary>
    ''' Declared WithEvents so Dialogo_Imprimir_Autorizadas receives this dialog's
    ''' Dialogo_Concluido.
    ''' </summary>
    Private WithEvents _Dialogo_Imprimir_Autorizadas As S9_Funcoes.Dialogo

    ''' <summary>
    ''' Answering "Não" exits at once and skips the list refresh below. Otherwise the DANFE is
    ''' opened for the Ordem_Movimento of each selected note, and then the same refresh used when
    ''' the send screen closes runs, with focus target B_Enviar.
    ''' </summary>
    Private Sub Dialogo_Imprimir_Autorizadas(sender As Object, e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dialogo_Imprimir_Autorizadas.Dialogo_Concluido

        If _Dialogo_Imprimir_Autorizadas.Botao_Selecionado = "Não" Then
            Exit Sub
        End If

        Dim Classe_Danfe As New Classe_Danfe

        Classe_Danfe.Abrir_Danfe(Controlador, Identificacao_Documento.Nota_Fiscal, (From F In Controlador.Lista_Selecionada Select F.Ordem_Movimento), False)

        _UC_Enviar_NFe_Fechou_tela()

    End Sub

    ''' <summary>
    ''' Métodos que exibe um dialogo de escolha para uso do sistema.
    ''' </summary>
    Private Sub Exibir_Dialogo_Imprimir_Notas_Autorizadas()

        ' "Não" is the default answer, and focus returns to Button_Pesquisar. The user's choice
        ' arrives through Dialogo_Concluido, not as a return value.
        _Dialogo_Imprimir_Autorizadas = New S9_Funcoes.Dialogo(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", "A(s)s NF-e(s) foi(ram) enviada(s). Deseja imprimir automaticamente o(s) Danfe(s) da(s) que foi(ram) autorizada(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao, Nothing, Button_Pesquisar, False, "", True, False)

    End Sub

#End Region

#End Region

#Region "Eventos"

#Region "Dialogos"

#Region "Click"

    ''' <summary>
    ''' Evento click do botão B_Visualizar_Danfe
    ''' Apenas envia para a tela de Envio de Danfe com visualização.
    ''' </summary>
    Private Sub B_Visualizar_Danfe_Click(sender As Object, e As RoutedEventArgs) Handles B_Visualizar_Danfe.Click

        ' Without a selection, a dialog is shown and no log entry is written.
        If Controlador.Item_Selecionado Is Nothing Then
            Exibir_Dialogo("Atenção", "Selecione uma NF-e para visualizar o Danfe.", B_Danfe)
            Exit Sub
        End If

        Gravar_Log_V2("Visualizou Danfe da NFe de Sequência " & Controlador.Item_Selecionado.Sequencia)
        ' This flag makes Enviar_Nota use the "Visualizando Danfe" title and skip the folder
        ' prompt. It also makes Enviar_Selecionadas print instead of sending.
        Controlador.Item_Selecionado.Marcada_Visualizacao = True

        Enviar_Nota(True)

    End Sub

    ''' <summary>
    ''' Evento click do botão B_Danfe
    ''' Abre o Danfe das NF-e selecionadas.
    ''' </summary>
    Private Sub B_Danfe_Click(sender As Object, e As RoutedEventArgs) Handles B_Danfe.Click

        ' Printing needs a selected row.
        If Controlador.Item_Selecionado Is Nothing Then
            Exibir_Dialogo("Atenção", "Selecione uma NF-e para imprimir a Danfe.", B_Danfe)
            Exit Sub
        End If

        'Se a nota estiver denegada,
        If Controlador.Item_Selecionado.Protocolo_Denegado <> "" OrElse (From F In Controlador.Lista_Selecionada Where F.Protocolo_Denegado <> "").Count > 0 Then
            Exibir_Dialogo("Atenção", "Essa NF-e está Denegada. Não é possível imprimir o Danfe.", B_Danfe)
            Exit Sub
        End If

        Dim Classe_Danfe As New Classe_Danfe

        ' Opens the DANFE for the Ordem_Movimento of each selected note in one call.
        Classe_Danfe.Abrir_Danfe(Controlador, Identificacao_Documento.Nota_Fiscal, (From F In Controlador.Lista_Selecionada Select F.Ordem_Movimento), False)

    End Sub

    ''' <summary>
    ''' Métodos acionado pelo button para realizar a pesquisa.
    ''' </summary>
    Private Sub Button_Consulta_Click(sender As Object, e As RoutedEventArgs) Handles Button_Pesquisar.Click

        ' The edition check and the licence check repeat the constructor's lock, with modal
        ' messages. Both also apply when the search is started by F11 or when the send screen
        ' closes.
        If S9_Ambiente.Ambiente.Sistema.Instancia.Versao_ACP_Rodando = S9_Ambiente.Ambiente.Versao_Shop.Shop Then
            S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Essa tela é exclusiva Corporate/Corporate Plus.", Button_Pesquisar, Nothing, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao)
            Exit Sub
        End If

        If Not S9_Ambiente.Ambiente.NFe.Tem_NFe Then
            S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Licença para Nota Fiscal Eletrônica não encontrada.", Button_Pesquisar, Nothing, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao)
            Exit Sub
        End If

        Dim Objeto_Foco As System.Windows.Controls.Control = Nothing
        Dim Mensagem As String

        Try

            ' A missing date throws Campo_Obrigatorio_Branco. Its Nome_Campo value decides, in the
            ' first Catch, which date picker gets the error text and the focus.
            If Me.Controlador.Controlador_Filtro.Data_Inicio Is Nothing Then

                Dim Exce As New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Data Inicial")
                Throw Exce

            End If

            If Me.Date_Data_Final.Data_Selecionada Is Nothing Then

                Dim Exce As New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Data Final")
                Throw Exce

            End If

            ' Equal dates pass. For example, start 10/05 with end 01/05 is rejected, and the
            ' message goes on Date_Data_Inicial.
            If Date_Data_Inicial.Data_Selecionada > Date_Data_Final.Data_Selecionada Then

                Mensagem = "O campo 'Data Inicial' não pode ser superior ao campo 'Data Final'. Favor corrigir."
                Objeto_Foco = Date_Data_Inicial
                Date_Data_Inicial.Mensagem_Erro = Mensagem
                Throw New Exception(Mensagem)
            End If

            'Desabilita o botão para não ser clicado antes da busca finalizar
            Button_Pesquisar.IsEnabled = False
            ' The button is disabled around Buscar_Dados. The wait overlay shown there covers the
            ' screen until Pesquisa_Concluida hides it.
            Buscar_Dados()
            'Habilita o botão depois que a busca for finalizada
            Button_Pesquisar.IsEnabled = True
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Only the two field names thrown above are mapped. Any other name shows the dialog
            ' with no focus target.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Objeto_Foco = Date_Data_Inicial
                    Date_Data_Inicial.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Objeto_Foco = Date_Data_Final
                    Date_Data_Final.Mensagem_Erro = ex.Message
            End Select
            Exibir_Dialogo("Atenção", ex.Message, Objeto_Foco)

        Catch ex As Exception
            ' Here Objeto_Foco is Date_Data_Inicial for the range error, or Nothing otherwise, in
            ' which case Exibir_Dialogo moves focus to the next element.
            Exibir_Dialogo("Atenção", ex.Message, Objeto_Foco)
        End Try

    End Sub

    ''' <summary>
    ''' Método executado quando uma tela é carrega.
    ''' </summary>
    Private Sub Tela_Carregada() Handles Me.Loaded

        ' In fiscal mode the dock/undock control is hidden.
        If S9_Ambiente.Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
        End If

        'Atribuí o foco no primeiro campo da tela
        Me.TextBox_Cliente_Codigo.Focus()

    End Sub


    ''' <summary>
    ''' Métodos que controla as teclas aceitas no formulário.
    ''' </summary>
    Private Sub Tela_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        'Anula o evento para não ser executado em duplicidade.
        e.Handled = True

        'Controla as teclas aceitas no formulário.
        Select Case e.Key
            ' Handled was set True first and is set back to False only under Case Else. F11 and
            ' Escape therefore stay handled even when their button is disabled and nothing runs.
            Case Key.F1
                Abrir_Ajuda(Tela_Enum)
            Case Key.F11
                If Me.Button_Pesquisar.IsEnabled = True Then
                    Button_Consulta_Click(Nothing, Nothing)
                End If
            Case Key.Escape
                If Me.Botoes_Controle_Tela.IsEnabled = True Then
                    Botoes_Controle_Tela.Fechar()
                End If
            Case Else
                'Se nada foi executo libera para não finalizar o método.
                e.Handled = False
        End Select

    End Sub


    ''' <summary>
    ''' Método utilizado para validar o uso do botão B_Enviar
    ''' </summary>
    Private Sub Button_Enviar_Click(sender As Object, e As RoutedEventArgs) Handles B_Enviar.Click

        ' A real send, so Enviar_Nota asks for no folder.
        Enviar_Nota(False)

    End Sub


    ''' <summary>
    ''' Método executado ao fazer uma ordenação de coluna no datagrid
    ''' </summary>
    Private Sub DataGrid_NFe_Alterou_Ordenacao(sender As Object, e As Alterou_OrdenacaoEventArgs) Handles DataGrid_NFe.Alterou_Ordenacao

        ' Only template columns are considered. For the column titled "Nome", sorting by code or
        ' by name swaps in the cell template that highlights that field. Any other sort path keeps
        ' the current template.
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then

            If Not TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
                Exit Sub

            End If

            Dim Coluna As JaltaRioDataGridColuna_Template = e.Coluna

            If e.Coluna.Header = "Nome" Then

                Select Case e.SortMemberPath

                    Case "Cli_For_Codigo"
                        Coluna.CellTemplate = FindResource("Template_Cli_For_Destaque_Codigo")

                    Case "Cli_For_Nome"
                        Coluna.CellTemplate = FindResource("Template_Cli_For_Destaque_Nome")

                End Select

            End If

        End If

    End Sub

#End Region


#End Region

#Region "Menu Opções"


    Private Sub DataGrid_NFe_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGrid_NFe.SelectionChanged

        ''Colocado aqui para evitar problemas nos calculos de totais que são feitos com base na linha selecionada 
        Controlador.Item_Selecionado = DataGrid_NFe.SelectedItem
        ' The controller's list is cleared and refilled rather than replaced, so code holding that
        ' collection keeps seeing the current selection. Item_Selecionado is the grid's
        ' SelectedItem, or Nothing when the selection is empty.
        Controlador.Lista_Selecionada.Clear()

        If DataGrid_NFe.SelectedItems.Count > 0 Then

            Controlador.Lista_Selecionada.AddRange(DataGrid_NFe.SelectedItems.ToObservableCollection(Of View_Movimento_Resumo_NFe)())

        End If

    End Sub

    ''' <summary>
    ''' Botão para consultar uma NF-e
    ''' </summary>
    Private Sub B_Consultar_Click(sender As Object, e As RoutedEventArgs) Handles B_Consultar.Click

        'Antes de exibir os dados do item selecionado
        'valida se o mesmo pode ser consultado
        If Controlador.Lista_Selecionada.Count = 0 Then

            S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Selecione um item na lista para consultar.", B_Enviar, Nothing,
                        Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao)

            Exit Sub
        End If

        ' A query needs exactly one selected note. Zero and two or more are both rejected before
        ' any screen is built.
        If Controlador.Lista_Selecionada.Count > 1 Then
            S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Selecione apenas um item na lista para consultar.", B_Enviar, Nothing,
                        Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao)

            Exit Sub
        End If

        Try

            ' Notes with Situacao "X" are not queried. The message sends the user to the external
            ' program.
            If Controlador.Item_Selecionado.Situacao = "X" Then

                S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Esta NFe foi exportada para ser enviada por um programa externo e não deve ser consultada pelo Shop Control." & vbNewLine &
                                "Essa operação deve ser feita pelo programa externo que enviou essa Nota.", B_Enviar, Nothing,
                                Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao)

                Exit Sub

            End If

            'Como o obj uc fica na tela e a chance o de ficar travado é maior
            'para o seu destruimento colocamos uma nova instancia
            _UC_Consulta_NFe = New Tela_Consult_NFe(Tela_Raiz, Tela_em_Si, Identificacao_Documento.Nota_Fiscal)

            ' The query screen shares the controller. Consultar_NFe_Selecionada runs as the
            ' callback once the screen is shown.
            _UC_Consulta_NFe.Controlador = Controlador

            'Exibir a tela de consulta
            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_UC_Consulta_NFe, Tela_Raiz, Tela_em_Si, True, 300, 0, True,
                                                    Sub() Controlador.Consultar_NFe_Selecionada(),
                                                    Nothing, True, Nothing)

        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, B_Consultar)
        End Try

    End Sub

    ''' <summary>
    ''' Botão para cancelar uma NF-e
    ''' </summary>
    Private Async Sub B_Cancelar_Click(sender As Object, e As RoutedEventArgs) Handles B_Cancelar.Click
        Try
            ' The note's movement is read and the cancellation screen works on its events, as the movement screen's does.
            Dim Eventos = Await Controlador.Preparar_Cancelamento()
            ' Preparar_Cancelamento is awaited first. Its result supplies the event type for the
            ' screen and, once the screen is shown, runs Encontra_NFe. Any exception from either
            ' step becomes a dialog focused on B_Cancelar.
            _UC_Cancelar_NFe = New Tela_Cancelar_NFe(Controlador.Controlador_Movimento, Tela_Raiz, Tela_em_Si, Eventos.Tipo_Evento)
            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_UC_Cancelar_NFe, Tela_Raiz, Tela_em_Si, True, 300, 0, True, Sub() Eventos.Encontra_NFe(Identificacao_Documento.NFe), Nothing, True, Nothing)
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, B_Cancelar)
        End Try
    End Sub

    ''' <summary>
    ''' Método executado quando a tela de Consulta de NF-e é fechada
    ''' </summary>
    Private Sub _UC_Consulta_NFe_Fechou_Tela() Handles _UC_Consulta_NFe.Fechou_Tela
        ' Closing the query screen only restores focus and does not refresh the list.
        B_Consultar.Focus()
    End Sub

    ''' <summary>
    ''' Método executado quando a tela de Envio de NF-e é fechada
    ''' </summary>
    Private Sub _UC_Enviar_NFe_Fechou_tela() Handles _UC_Enviar_NFe.Fechou_tela

        ' Pesquisa_Concluida will focus B_Enviar. The search is rerun through
        ' Button_Consulta_Click, so its edition, licence and date checks apply, and a failed check
        ' means no refresh.
        Objeto_Foco_Pesquisa = B_Enviar

        Button_Consulta_Click("", New RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Método executado quando a tela de Cancelar NF-e é fechada
    ''' </summary>
    Private Sub _UC_Cancelar_NFe_Fechou_Tela() Handles _UC_Cancelar_NFe.Fechou_Tela

        ' Unlike closing the send screen, this reruns the search directly and skips the date
        ' validation. Focus ends on B_Cancelar.
        Objeto_Foco_Pesquisa = B_Cancelar

        Button_Pesquisar.IsEnabled = False
        Buscar_Dados()
        'Habilita o botão depois que a busca for finalizada
        Button_Pesquisar.IsEnabled = True

    End Sub

    ''' <summary>
    ''' E-mail is offered only when Habilita_Corporate_Plus is set, at least one note is selected
    ''' and every selected note has a Protocolo_Autorizacao.
    ''' </summary>
    Private Sub B_Email_Click(sender As Object, e As RoutedEventArgs) Handles B_Email.Click

        If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate_Plus = False Then

            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Me.Tela_em_Si, "Atenção", "Essa função é exclusiva da versão Corporate Plus.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao, Nothing, B_Email, Nothing, "", TextAlignment.Center, False, False, False)
            Exit Sub
        End If

        If Me.Controlador.Lista_Selecionada.Count = 0 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Me.Tela_em_Si, "Atenção", "Selecione ao menos uma NF-e para enviar e-mail.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao, Nothing, B_Email, Nothing, "", TextAlignment.Center, False, False, False)
            Exit Sub
        End If

        If (From C In Me.Controlador.Lista_Selecionada Where String.IsNullOrEmpty(C.Protocolo_Autorizacao)).Count > 0 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Me.Tela_em_Si, "Atenção", "Não é possível enviar e-mail de uma nota não autorizada.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao, Nothing, B_Email, Nothing, "", TextAlignment.Center, False, False, False)
            Exit Sub
        End If

        ' A Stack built from a sequence pushes its items in order, so they pop in reverse. A
        ' selection A, B, C is e-mailed C, B, A.
        Dim Lista_selecionados As New Stack(Of View_Movimento_Resumo_NFe)(Me.Controlador.Lista_Selecionada)

        Exibir_Tela_Enviar_Email(Lista_selecionados)

    End Sub


    ''' <summary>
    ''' Takes one note from the stack per call and makes it the controller's Item_Selecionado,
    ''' replacing the grid's current item. The stack must not be empty: B_Email checks the count
    ''' before the first call, and the Unloaded handler checks it before each later call.
    ''' </summary>
    Private Sub Exibir_Tela_Enviar_Email(ByVal Itens As Stack(Of View_Movimento_Resumo_NFe))

        Dim Lista_selecionados_Fila As Stack(Of View_Movimento_Resumo_NFe) = Itens
        Dim Item_Seleconado As View_Movimento_Resumo_NFe = Lista_selecionados_Fila.Pop

        Me.Controlador.Item_Selecionado = Item_Seleconado

        Dim NFe_Envio As New UC_Movimento_Enviar_Email_NFe(Tela_Raiz, Tela_em_Si, Me.Controlador, Identificacao_Documento.Nota_Fiscal)

        ' When the e-mail screen unloads, the next note's screen opens from the same stack.
        ' Cancelling any screen stops the chain and leaves the rest unsent.
        AddHandler NFe_Envio.Unloaded, Sub()
                                           'Fechou
                                           If NFe_Envio.Cancelado = True Then
                                               Exit Sub
                                           End If

                                           'Se tem itens selecionado inicia outra tela de email de NfE
                                           If Lista_selecionados_Fila.Count > 0 Then
                                               Exibir_Tela_Enviar_Email(Lista_selecionados_Fila)
                                           End If

                                       End Sub

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(NFe_Envio, Tela_Raiz, Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub


    ''' <summary>
    ''' Exports the distribution XML of the selected note through the same routine as the support
    ''' export. This path writes no log entry.
    ''' </summary>
    Private Async Sub B_Distribuicao_Click(sender As Object, e As RoutedEventArgs)
        ' The selected note with its protocol (nfeProc), as the movement screen's distribution export writes it.
        Exportar_XML_Selecionada(S9_Ambiente.Enumerador.Movimento.NFe.Tipo_XML.XML_Distribuicao)
    End Sub

    ''' <summary>
    ''' Dispatches on the menu name returned for the clicked item.
    ''' </summary>
    Private Sub Menu_Opcoes_NFe_Click(sender As Object, e As RoutedEventArgs)

        Select Case S9_Funcoes.Funcoes.Menus.Retorna_Menu_Clicado(CType(e.OriginalSource, JaltaRioMenuItem))

            Case "MENU_CONFIGURAR_TELA"
                ' The configuration permission is checked only for exit screens. On entry screens
                ' the constructor has already hidden this menu item.
                If _Tipo = Tipo_Movimento.Saida Then
                    If Not Classe_Permissoes_Telas_Configuracao.SAIDAS_NFE Then
                        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Me.Tela_em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.",
                                                  Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao, Nothing, MenuItem_Opcoes, Nothing, "", TextAlignment.Center, False, True, False)
                        Exit Sub
                    End If
                End If

                Gravar_Log_V2("Abriu a tela de configurações")
                Dim UserControlConfig As New UC_NFe_Enviar_Varias_Configuracoes
                ' The configuration screen gets this screen as its parent, and B_Voltar is focused
                ' once it is shown.
                UserControlConfig.Tela_Pai = Me

                S9_Funcoes.Modulo_Animacoes.Exibir_Tela(UserControlConfig, Tela_Raiz, Tela_em_Si, True, 300, 0, True,
                                                        Sub() UserControlConfig.B_Voltar.Focus(),
                                                        Nothing, True, Nothing)

            Case "MENU_EXPORTAR_EXTERNO"

                ' Exporting for an external program needs its own permission. It then goes through
                ' Enviar_Nota with Somente_Exportar True, without setting the preview flag, so a
                ' folder is asked for.
                If Not Controlador.Controlador_Permissoes.NFE_PODE_EXPORTAR_XML_PROG_EXTERNO Then
                    S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Me.Tela_em_Si, "Atenção", "Esse funcionário não tem permissão para exportar a NF-e para programa externo.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Padrao, Nothing, B_Enviar, Nothing, "", TextAlignment.Center, False, True, False)
                    Exit Sub
                End If

                Enviar_Nota(True)

            Case "MENU_EXPORTAR_XML_SUPORTE"
                'Exporta a estatistica de leitura dos XMLs para uso do suporte na solução de problemas com registro de entradas
                Exporta_XML_Suporte()


        End Select

    End Sub

    ''' <summary>
    ''' Opens a client-only search. All filter types except Tipo_Cliente are switched off. Photos
    ''' are searched only in the "Busca_Completa_CliFor" layout, and Alterou_Template keeps that
    ''' setting in step when the user changes layout. The search's name ends with the name read from
    ''' Tipo, so entry and exit differ.
    ''' </summary>
    Private Sub Cliente_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles TextBox_Cliente_Codigo.Clicou_Lupa

        Dim Filtro As Classe_Configuracoes_Filtros_Cli_For

        _Pesquisa_Cli_For = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)("Cliente - Busca",
                                                                {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                "Estilo_Expander_Busca_Movimento",
                                                                "Estilo_Borda_Externa_Movimento",
                                                                "Nome",
                                                                New CustomerSupplierSearchFilterView(),
                                                                Nothing,
                                                                Nothing,
                                                                False,
                                                                False,
                                                                Nothing,
                                                                "",
                                                                "Últimos Acessados",
                                                                Nothing,
                                                                True,
                                                                Nothing,
                                                                False,
                                                                S9_Ambiente.Ambiente.Versao_Shop.Shop,
                                                                New Classe_Cli_For(False, True, "Busca_Cli_For_Enviar_NFe_" & JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Tipo)),
                                                                Nothing,
                                                                Nothing,
                                                                "",
                                                                Nothing)

        _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = _Pesquisa_Cli_For.Layout_Inicial = "Busca_Completa_CliFor"

        Filtro = _Pesquisa_Cli_For.Controlador.Controlador_Filtro
        Filtro.Tipo_Cliente = True
        Filtro.Tipo_Comissionado = False
        Filtro.Tipo_Fornecedor = False
        Filtro.Tipo_Funcionario = False
        Filtro.Tipo_Outros = False
        Filtro.Tipo_Revendedor = False

        AddHandler _Pesquisa_Cli_For.Alterou_Template, Sub(send, Nome_Template)
                                                           _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                                                       End Sub

        _Pesquisa_Cli_For.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_em_Si, Me.TextBox_Cliente_Codigo, Me.TextBox_Cliente_Codigo.Text, Nothing, Me.TextBox_Cliente_Codigo, False, True, True, True, True)

    End Sub

    ''' <summary>
    ''' Nothing is written when no entity comes back or the search was cancelled.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For) Handles _Pesquisa_Cli_For.Terminou_Pesquisa

        If Entidade_Selecionada IsNot Nothing Then

            'Verifica se cancelou a pesquisa
            If Cancelado Then

                Exit Sub

            End If

            ' The chosen client is stored in three values: Ordem as Valor_Salvar, Codigo as
            ' Valor_Chave and Nome as Valor_Detalhe.
            Controlador.Controlador_Filtro.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Controlador_Filtro.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Controlador_Filtro.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome

        End If

    End Sub

    Private Sub _Controlador_Chama_Tela_Data_Saida() Handles _Controlador.Chama_Tela_Data_Saida

        ' Asks for the exit date only on exit movements, and only when NFe_Solicitar_Data_Saida is
        ' on.
        If Me.Controlador.Tipo_Movimento = S9_Ambiente.Enumerador.Movimento.Tipo_Movimento.Saida Then

            If S9_Ambiente.Ambiente.NFe.NFe_Solicitar_Data_Saida = False Then Exit Sub


            Dim UC_Data_Saida As New UC_Data_Saida(Controlador)
            UC_Data_Saida.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
            AddHandler UC_Data_Saida.Pressionou_OK, Sub() UC_Data_Saida.Close()
            ' ShowDialog blocks until the window closes, which happens when OK is pressed, so this
            ' handler returns only after the date dialog is gone.
            UC_Data_Saida.ShowDialog()
        End If

    End Sub

    Private Sub _Controlador_Terminou_Enviar() Handles _Controlador.Terminou_Enviar

        ' If errors exist when the send ends, the send screen grows from 200 to 350 so the error
        ' list fits.
        If _Controlador.Lista_Erros.Count > 0 Then
            _UC_Enviar_NFe.Height = 350
        End If

    End Sub


    ''' <summary>
    ''' Método para alimentar o objeto de funcionamento da caixa de espera.
    ''' </summary>
    Private Sub _Controlador_Pesquisa_Concluida() Handles _Controlador.Pesquisa_Concluida

        ' Any screen that set a focus target keeps it. Otherwise focus falls back to the search
        ' button.
        If Objeto_Foco_Pesquisa Is Nothing Then
            Objeto_Foco_Pesquisa = Button_Pesquisar
        End If

        'Ocultar a tela de espera
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Espera, 300, 0, True, Sub() Objeto_Foco_Pesquisa.Focus(), False, Nothing)

    End Sub

    ''' <summary>
    ''' Gravar Logs - Versão antiga. Não Aceitar
    ''' </summary>
    ''' <param name="Descricao">Mensagem que será armazenada no log</param>
    ''' <param name="Tipo">Enum que define o tipo de log</param>
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Funcoes_Util_Dados.Tipo_Log)

        ' Writes to the movements module with this screen's Tela_Enum, fixed zero or empty values
        ' for the numeric and text fields, and the current branch's Ordem.
        Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Movimentos, Tela_Enum, Tipo, S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log.Div, Descricao, 0L, 0D, "", S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem, 0, False)

    End Sub

    Private Sub Gravar_Log_V2(ByVal Mensagem_Log As String)
        ' The log screen is chosen from Tipo, so entry and exit actions are logged apart.
        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimentos, If(Me.Tipo = Tipo_Movimento.Entrada, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_NFe_Enviar_Varias_Entrada, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_NFe_Enviar_Varias_Saida), S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.CriarEditarExcluirBasico, Mensagem_Log)
    End Sub
    ''' <summary>
    ''' Evento executado quando clica em Observações do botão OPções das telas de Notas fiscais
    ''' </summary>
    Private Sub Exibir_Tela_Observacoes(ByVal Controlador_Movimento As Classe_Movimento)

        Dim tela_obs As UC_Movimento_Obs_Fiscais =
        New UC_Movimento_Obs_Fiscais(Controlador_Movimento) With {
            .DataContext = New Tela_Movimento_Fake With {
                    .Controlador_Movimento = Controlador_Movimento
                    }
                }

        ' Shown in its own borderless, transparent, centred window. ShowDialog blocks until
        ' Fechou_Tela closes it.
        Dim janela As New Window With {
            .Content = tela_obs, 'Define o conteúdo da janela como a tela de trabalho
            .AllowsTransparency = True, 'Permite transparências?
            .WindowStyle = Windows.WindowStyle.None, 'Estilo como nenhum
            .Background = Brushes.Transparent, 'Tela transparente
            .WindowStartupLocation = WindowStartupLocation.CenterScreen 'Centraliza na tela
                }

        AddHandler tela_obs.Fechou_Tela, Sub() janela.Close()
        janela.ShowDialog()

    End Sub

    Private Async Sub B_Volumes_Click(sender As Object, e As RoutedEventArgs) Handles B_Volumes.Click
        ' The volumes of the selected note's movement, as the movement screen's Volumes edits them.
        Try
            ' The movement is loaded before Controlador_Movimento is read, so the volumes screen
            ' edits the selected note's delivery data. A failure is shown as a dialog focused on
            ' B_Volumes.
            Await Controlador.Encontra_Movimento_Selecionado()
            Dim Tela As New UC_Endereco_Entrega_Volumes With {.Controlador_Movimento_Entrega = Controlador.Controlador_Movimento.Controlador_Movimento_Entrega}
            AddHandler Tela.Fechou, Sub() B_Volumes.Focus()
            S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Tela.B_Voltar)
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, B_Volumes)
        End Try
    End Sub

    ''' <summary>
    ''' The minimal DataContext the observations screen needs for its bindings: one property holding
    ''' the movement controller.
    ''' </summary>
    Private Class Tela_Movimento_Fake
        Public Property Controlador_Movimento As Classe_Movimento
    End Class

#End Region

#End Region
End Class

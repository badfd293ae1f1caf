' A docked WPF screen that lists complementary NF-e notes for a date range and a client. From that
' list the user can send or export, consult, cancel, print the DANFE of, or e-mail the selected
' notes. Every action works on one shared controller, which is also the DataContext. The grid's
' selection writes Item_Selecionado and Lista_Selecionada into it, and each child screen (send,
' consult, cancel, e-mail) is handed that same controller. Searches show a spinner that the
' controller's Pesquisa_Concluida event hides, and closing the send or cancel screen runs the
' search again so the list shows the notes' new situation.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes

Public Class Tela_NFe_Complementar_Enviar_Varias
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Identifies this screen to the help file opened by F1 and to the log entries written by
    ''' Grava_Log.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs
        Get
            Return Tela_Origem_Logs.NFe_Complementar_Enviar_Varias
        End Get
    End Property


#Region " Propriedades e Funcoes "

    ''' <summary>
    ''' WithEvents lets the Handles clauses below react to the controller's Terminou_Enviar and
    ''' Pesquisa_Concluida events and to each child screen's closing event; assigning a new instance
    ''' to one of these fields moves the handler to that instance.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Movimento_NFe_Nota_Complementar
    Private WithEvents _UC_Enviar_NFe As Tela_Enviar_NFe
    Private WithEvents _UC_Consulta_NFe As Tela_Consult_NFe
    Private WithEvents _UC_Cancelar_NFe As Tela_Cancelar_NFe
    Private WithEvents _Pesquisa_Cli_For As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, S9_Classes.Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Control that gets focus when the next search finishes; Nothing means Button_Pesquisar. It is
    ''' never set back to Nothing, so once a closing child screen sets it, later searches keep
    ''' focusing that control.
    ''' </summary>
    Private Objeto_Foco_Pesquisa As Control
    ''' <summary>
    ''' Spinner created by Buscar_Dados and hidden by _Controlador_Pesquisa_Concluida; each search
    ''' replaces it with a new one.
    ''' </summary>
    Private Espera As Espera_Circular


    Property Controlador() As Classe_Movimento_NFe_Nota_Complementar
        Get
            Return _Controlador
        End Get
        Set(ByVal value As Classe_Movimento_NFe_Nota_Complementar)
            _Controlador = value
        End Set
    End Property

    Sub New()
        ' These starting instances are replaced by fresh ones each time the send or consult screen
        ' is opened.
        _UC_Enviar_NFe = New Tela_Enviar_NFe(Tela_Raiz, Tela_em_Si, Identificacao_Documento.Desconhecido)
        _UC_Consulta_NFe = New Tela_Consult_NFe(Tela_Raiz, Tela_em_Si, Identificacao_Documento.Desconhecido)
        Objeto_Foco_Pesquisa = Nothing

        InitializeComponent()

        Controlador = New Classe_Movimento_NFe_Nota_Complementar
        ' Binding the window to the controller is what lets the filter fields and the grid read
        ' and write the controller's properties.
        Me.DataContext = Controlador


        ' Without NF-e licensing, or on Versao_Shop.Francesinha, all five action buttons start
        ' disabled; Button_Consulta_Click shows a message for the same two cases instead of
        ' searching.
        If Sistema.Instancia.Versao_ACP_Rodando = Versao_Shop.Francesinha Or Not Ambiente.NFe.Tem_NFe Then
            B_Enviar.IsEnabled = False
            B_Consultar.IsEnabled = False
            B_Email.IsEnabled = False
            B_Danfe.IsEnabled = False
            B_Cancelar.IsEnabled = False
        End If

    End Sub

    ''' <summary>
    ''' When no Retorno_Foco is given, the dialog's callback moves focus to the next element;
    ''' otherwise Retorno_Foco is handed to the dialog.
    ''' </summary>
    Sub Exibir_Dialogo(Titulo As String, Mensagem As String, Optional Retorno_Foco As UIElement = Nothing, Optional Dialogo_Erro As Boolean = False)

        Dim Retorno As Dialogo.CallBack_Opcional = Sub()
                                                       If Retorno_Foco Is Nothing Then Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                                   End Sub

        Dialogo.Exibir(Tela_Raiz, Tela_em_Si, Titulo, Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Retorno_Foco, Retorno, "", TextAlignment.Center, Dialogo_Erro, True, False)

    End Sub

    Private Sub Buscar_Dados()

        ' Nothing here hides the spinner; that waits for the controller's Pesquisa_Concluida
        ' event.
        Espera = New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        Controlador.Executa_Pesquisa_NFe_Complementar()

    End Sub

    ''' <summary>
    ''' Somente_Exportar is True only from the MENU_EXPORTAR_EXTERNO menu item; it changes the title
    ''' and is passed on to Exportar_E_Enviar, which runs once the send screen is shown.
    ''' </summary>
    Private Sub Enviar_Nota(Somente_Exportar As Boolean)

        Try
            If Controlador.Item_Selecionado Is Nothing Then
                Throw New Exception("Selecione uma NF-e para exportar.")
            End If


            ' A new send screen per call; because the field is WithEvents, its closing handler and
            ' the resize in _Controlador_Terminou_Enviar act on this instance.
            _UC_Enviar_NFe = New Tela_Enviar_NFe(Tela_Raiz, Tela_em_Si, Identificacao_Documento.Desconhecido)


            If Somente_Exportar Then
                _UC_Enviar_NFe.Titulo.Text = "Exportar para programa Externo"
            End If

            _UC_Enviar_NFe.B_Danfe.Visibility = Visibility.Collapsed
            _UC_Enviar_NFe.B_Email.Visibility = Visibility.Collapsed

            ' Starts small and is raised to 350 by _Controlador_Terminou_Enviar when errors come
            ' back.
            _UC_Enviar_NFe.Height = 200

            ' Clearing the errors first makes the count checked in Terminou_Enviar reflect only
            ' this send.
            Controlador.Lista_Erros.Clear()
            Controlador.Mensagem = "Buscando informações da NFe"

            ' Situacao "X" marks a note exported for an external program; only the answer "Não"
            ' stops here, before the send screen is shown.
            If Controlador.Item_Selecionado.Situacao = "X" Then

                If Dialogo_Modal.Mostrar("Atenção", "Esta NF-e foi exportada para ser enviada por um programa externo." & vbCrLf & _
                          "Se você já enviou por outro software NÃO deve continuar" & vbCrLf & _
                          "Deseja continuar?", B_Enviar, {"Sim", "Não"}, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Normal) = "Não" Then
                    Exit Sub
                End If

            End If

            _UC_Enviar_NFe.Controlador = Controlador
            ' The send screen shows the sending (or export) of the selected notes, which starts as it is shown.
            _UC_Enviar_NFe.B_Enviar_Nota.Visibility = Visibility.Collapsed
            Modulo_Animacoes.Exibir_Tela(_UC_Enviar_NFe, Tela_Raiz, Tela_em_Si, True, 300, 0, True, Sub() Exportar_E_Enviar(Somente_Exportar), Nothing, True, Nothing)

        Catch ex As Exception
            ' Also reached when nothing is selected, showing the thrown message.
            Exibir_Dialogo("Atenção", ex.Message)
            Exit Sub
        End Try
    End Sub


    Private Async Sub Exporta_XML_Suporte()

    End Sub

#End Region


#Region " Eventos "

    ''' <summary>
    ''' Prints only Item_Selecionado, by its Ordem_Movimento, even when several rows are selected.
    ''' </summary>
    Private Sub B_Danfe_Click(sender As Object, e As RoutedEventArgs) Handles B_Danfe.Click

        Try
            If Controlador.Item_Selecionado Is Nothing Then
                Exibir_Dialogo("Atenção", "Selecione uma NF-e para imprimir a Danfe.")
                Exit Sub
            End If

            Dim Imprimir As New Classe_Danfe

            Imprimir.Abrir_Danfe(Controlador, Identificacao_Documento.Desconhecido, {Controlador.Item_Selecionado.Ordem_Movimento}, False)

        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, B_Danfe)
            Exit Sub
        End Try


    End Sub

    ''' <summary>
    ''' Also called by F11 and by the send screen's closing handler; sender and e are never read, so
    ''' Nothing or "" work. The version and license checks sit outside the Try and show their own
    ''' dialogs.
    ''' </summary>
    Private Sub Button_Consulta_Click(sender As Object, e As RoutedEventArgs) Handles Button_Pesquisar.Click

        Dim Campo_Com_Erro As Control = Nothing

        If Sistema.Instancia.Versao_ACP_Rodando = Versao_Shop.Francesinha Then
            Dialogo_Modal.Mostrar("Atenção", "Essa tela é exclusiva Corporate/Corporate Plus.", Button_Pesquisar, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Normal)
            Exit Sub
        End If

        If Not Ambiente.NFe.Tem_NFe Then
            Dialogo_Modal.Mostrar("Atenção", "Licença para Nota Fiscal Eletrônica não encontrada.", Button_Pesquisar, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Normal)
            Exit Sub
        End If

        Try
            Dim Mensagem_Validacao As String

            '####################  VALIDAÇÃO #################################
            If Controlador.Controlador_Filtro.Data_Inicio Is Nothing Then
                Throw New Excecoes.Validacao.Campo_Obrigatorio_Branco("Data Inicial")
            End If

            If Date_Data_Final.Data_Selecionada Is Nothing Then
                Throw New Excecoes.Validacao.Campo_Obrigatorio_Branco("Data Final")
            End If

            ' Example: Data Inicial 10/03 with Data Final 05/03 marks Data Inicial with the
            ' message and keeps it as the field to refocus.
            If Date_Data_Inicial.Data_Selecionada > Date_Data_Final.Data_Selecionada Then
                Mensagem_Validacao = "O campo 'Data Inicial' não pode ser superior ao campo 'Data Final'. Favor corrigir."
                Campo_Com_Erro = Date_Data_Inicial
                Date_Data_Inicial.Mensagem_Erro = Mensagem_Validacao
                Throw New Exception(Mensagem_Validacao)
            End If

            ' The button is disabled only while Buscar_Dados runs and is enabled again as soon as
            ' it returns.
            Button_Pesquisar.IsEnabled = False
            Buscar_Dados()
            Button_Pesquisar.IsEnabled = True

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Nome_Campo decides which date picker shows the error and gets focus back after the
            ' dialog.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Campo_Com_Erro = Date_Data_Inicial
                    Date_Data_Inicial.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Campo_Com_Erro = Date_Data_Final
                    Date_Data_Final.Mensagem_Erro = ex.Message
            End Select
            Exibir_Dialogo("Atenção", ex.Message, Campo_Com_Erro)
            Exit Sub
        Catch ex As Exception
            ' For the date-order case Campo_Com_Erro was set before the throw, so Data Inicial is
            ' refocused; for other errors it is Nothing and focus moves on.
            Exibir_Dialogo("Atenção", ex.Message, Campo_Com_Erro)
            Exit Sub
        End Try

    End Sub

    Private Sub Tela_Carregada() Handles Me.Loaded


        ' While Executando_Fiscal is set, the screen hides its dock/undock control.
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
        End If

        TextBox_Cliente_Codigo.Focus()

    End Sub


    Private Sub Tela_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front and set back in Case Else, so only F1, F11 and Escape are
        ' consumed and every other key keeps its normal handling.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F11
                ' Checking IsEnabled keeps F11 from starting a search while one is already
                ' running.
                If Button_Pesquisar.IsEnabled Then Button_Consulta_Click(Nothing, Nothing)
            Case Key.Escape
                If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Button_Enviar_Click(sender As Object, e As RoutedEventArgs) Handles B_Enviar.Click

        Enviar_Nota(False)

    End Sub

    Private Sub DataGrid_NFe_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGrid_NFe.SelectionChanged

        ' Item_Selecionado is the grid's SelectedItem, while Lista_Selecionada is rebuilt from all
        ' SelectedItems. Clearing it first makes it match the current selection exactly, and
        ' leaves it empty when nothing is selected.
        Controlador.Item_Selecionado = DataGrid_NFe.SelectedItem

        Controlador.Lista_Selecionada.Clear()
        If DataGrid_NFe.SelectedItems.Count > 0 Then

            JaltaRio_Funcoes.Observable.AddRange(Controlador.Lista_Selecionada, JaltaRio_Funcoes.Observable.ToObservableCollection(Of View_Movimento_Resumo_NFe)(DataGrid_NFe.SelectedItems))
        End If

    End Sub

    Private Sub B_Consultar_Click(sender As Object, e As RoutedEventArgs) Handles B_Consultar.Click

        ' The guard checks the list, but only Item_Selecionado is tested for the external mark and
        ' named in the log.
        If Controlador.Lista_Selecionada.Count = 0 Then
            Dialogo_Modal.Mostrar("Atenção", "Selecione um item na lista para consultar.", B_Enviar, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Normal)
            Exit Sub
        End If

        Try

            If Controlador.Item_Selecionado.Situacao = "X" Then
                Dialogo_Modal.Mostrar("Atenção", "Esta NFe foi exportada para ser enviada por um programa externo e não deve ser consultada pelo Shop Control." & vbCrLf & _
                        "Essa operação deve ser feita pelo programa externo que enviou essa Nota.", B_Enviar, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Normal)
                Exit Sub
            End If

            _UC_Consulta_NFe = New Tela_Consult_NFe(Tela_Raiz, Tela_em_Si, Identificacao_Documento.Desconhecido)

            _UC_Consulta_NFe.Controlador = Controlador

            ' Writing the log entry and starting the consultation both run as the callback once
            ' the consult screen is shown.
            Modulo_Animacoes.Exibir_Tela(_UC_Consulta_NFe, Tela_Raiz, Tela_em_Si, True, 300, 0, True,
                                         Sub()
                                             Gravar_Log_V2("Consultou a NFe Complementar de chave " & Controlador.Item_Selecionado.Chave_Acesso)
                                             Controlador.Consultar_NFe_Selecionada()
                                         End Sub, Nothing, True, Nothing)

        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Being Async Sub, a failure of the awaited Preparar_Cancelamento still lands in this Try and
    ''' shows its message.
    ''' </summary>
    Private Async Sub B_Cancelar_Click(sender As Object, e As RoutedEventArgs) Handles B_Cancelar.Click
        Try
            ' The note's movement is read and the cancellation screen works on its events, as the movement screen's does.
            Dim Eventos = Await Controlador.Preparar_Cancelamento()
            ' The cancel screen gets the controller's movement controller and the event type that
            ' Preparar_Cancelamento returned; Encontra_NFe then runs once the screen is shown.
            _UC_Cancelar_NFe = New Tela_Cancelar_NFe(Controlador.Controlador_Movimento, Tela_Raiz, Tela_em_Si, Eventos.Tipo_Evento)
            Modulo_Animacoes.Exibir_Tela(_UC_Cancelar_NFe, Tela_Raiz, Tela_em_Si, True, 300, 0, True, Sub() Eventos.Encontra_NFe(Identificacao_Documento.NFe), Nothing, True, Nothing)
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, B_Cancelar)
        End Try
    End Sub

    Private Sub _UC_Consulta_NFe_Fechou_Tela() Handles _UC_Consulta_NFe.Fechou_Tela

        ' Closing the consult screen only returns focus; the list is not searched again.
        B_Consultar.Focus()

    End Sub

    Private Sub _UC_Enviar_NFe_Fechou_tela() Handles _UC_Enviar_NFe.Fechou_tela

        ' Setting the focus target first makes B_Enviar get focus once the refreshed list arrives;
        ' the version, license and date checks run again.
        Objeto_Foco_Pesquisa = B_Enviar
        Button_Consulta_Click("", New RoutedEventArgs)

    End Sub

    Private Sub _UC_Cancelar_NFe_Fechou_Tela() Handles _UC_Cancelar_NFe.Fechou_Tela

        Objeto_Foco_Pesquisa = B_Cancelar
        ' Unlike closing the send screen, this searches through Buscar_Dados directly and skips
        ' the checks in Button_Consulta_Click.
        Button_Pesquisar.IsEnabled = False
        Buscar_Dados()
        Button_Pesquisar.IsEnabled = True
    End Sub

    Private Sub B_Email_Click(sender As Object, e As RoutedEventArgs) Handles B_Email.Click

        ' Three checks run in order: Corporate Plus, at least one selected note, and an
        ' authorization protocol on every selected note. A single note without one blocks the
        ' whole batch.
        If Not Ambiente.Seguranca.Habilita_Corporate_Plus Then
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Essa função é exclusiva da versão Corporate Plus.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, B_Email, Nothing, "", TextAlignment.Center, False, False, False)
            Exit Sub
        End If

        If Controlador.Lista_Selecionada.Count = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Selecione ao menos uma NF-e para enviar e-mail.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, B_Email, Nothing, "", TextAlignment.Center, False, False, False)
            Exit Sub
        End If

        If Controlador.Lista_Selecionada.Where(Function(F) String.IsNullOrEmpty(F.Protocolo_Autorizacao)).Count > 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Não é possível enviar e-mail de uma nota não autorizada.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, B_Email, Nothing, "", TextAlignment.Center, False, False, False)
            Exit Sub
        End If


        ' The stack pops in reverse list order: selecting A, B, C opens the e-mail screens for C,
        ' then B, then A.
        Dim Itens As New Stack(Of View_Movimento_Resumo_NFe)(Controlador.Lista_Selecionada)

        Exibir_Tela_Enviar_Email(Itens)

    End Sub

    ''' <summary>
    ''' Each e-mail screen opens the next one from its Unloaded handler, so the screens appear one
    ''' at a time; cancelling one stops the rest. Item_Selecionado is overwritten with each item, so
    ''' afterwards it holds the last one shown rather than the grid's selection.
    ''' </summary>
    Private Sub Exibir_Tela_Enviar_Email(Itens As Stack(Of View_Movimento_Resumo_NFe))
        Dim Item As View_Movimento_Resumo_NFe = Itens.Pop

        Controlador.Item_Selecionado = Item

        Dim UC_Enviar_Email As New UC_Movimento_Enviar_Email_NFe(Tela_Raiz, Tela_em_Si, Controlador, Identificacao_Documento.Desconhecido)

        AddHandler UC_Enviar_Email.Unloaded, Sub()
                                                 If Not UC_Enviar_Email.Cancelado Then
                                                     If Itens.Count > 0 Then Exibir_Tela_Enviar_Email(Itens)
                                                 End If
                                             End Sub

        Modulo_Animacoes.Exibir_Tela(UC_Enviar_Email, Tela_Raiz, Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub


    Private Sub Menu_Opcoes_NFe_Click(sender As Object, e As RoutedEventArgs)

        ' The clicked menu item's name picks the action, and any other name does nothing.
        Dim Opc As String = Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)

        If Opc = "MENU_EXPORTAR_EXTERNO" Then
            Enviar_Nota(True)

        ElseIf Opc = "MENU_EXPORTAR_XML_SUPORTE" Then
            Exportar_XML_Suporte()

        Else
            Exit Sub

        End If


    End Sub

    Private Sub Cliente_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles TextBox_Cliente_Codigo.Clicou_Lupa

        ' A fresh client search screen per click, using three layouts and a customer/supplier
        ' filter view.
        _Pesquisa_Cli_For = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, S9_Classes.Classe_Cli_For, Tela_Cli_For)("Cliente - Busca",
                                                                                                                                                {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                                                                "Estilo_Expander_Busca_Movimento",
                                                                                                                                                "Estilo_Borda_Externa_Movimento",
                                                                                                                                                "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.Francesinha, New S9_Classes.Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Photos are loaded only in the Busca_Completa_CliFor layout, both at the start and
        ' whenever the handler below sees the template change.
        _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = (_Pesquisa_Cli_For.Layout_Inicial = "Busca_Completa_CliFor")

        ' Restricts the search to records of the client type.
        With _Pesquisa_Cli_For.Controlador.Controlador_Filtro
            .Tipo_Cliente = True

            .Tipo_Comissionado = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
        End With

        AddHandler _Pesquisa_Cli_For.Alterou_Template, Sub(send, Nome_Template)
                                                           _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                       End Sub

        ' The box's current text seeds the search, and the chosen record comes back through
        ' Terminou_Pesquisa.
        _Pesquisa_Cli_For.Abrir_Selecao(Tela_Raiz, Tela_em_Si, TextBox_Cliente_Codigo, TextBox_Cliente_Codigo.Text, New Thickness, TextBox_Cliente_Codigo, False, True, True, True, True)


    End Sub

    ''' <summary>
    ''' When the search returns no entity, the filter is left as it was; a returned entity is
    ''' applied only if the search was not cancelled.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For) Handles _Pesquisa_Cli_For.Terminou_Pesquisa

        If Entidade_Selecionada Is Nothing Then
        Else
            If Cancelado Then
                Exit Sub
            End If

            ' The filter keeps Ordem as the value to save, Codigo as the key shown in the box, and
            ' Nome as the detail text.
            Controlador.Controlador_Filtro.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Controlador_Filtro.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Controlador_Filtro.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome

        End If

    End Sub

    Private Sub _Controlador_Terminou_Enviar() Handles _Controlador.Terminou_Enviar

        ' Makes room for the error list only on the current send screen.
        If _Controlador.Lista_Erros.Count > 0 Then
            _UC_Enviar_NFe.Height = 350
        End If

    End Sub

    Private Sub _Controlador_Pesquisa_Concluida() Handles _Controlador.Pesquisa_Concluida

        If Objeto_Foco_Pesquisa Is Nothing Then
            Objeto_Foco_Pesquisa = Button_Pesquisar
        End If

        ' Focus moves once the spinner's hide animation ends.
        Modulo_Animacoes.Ocultar_Tela(Espera, 300, 0, True, Sub() Objeto_Foco_Pesquisa.Focus(), False, Nothing)

    End Sub

#End Region

    ''' <summary>
    ''' Logs at level Alteracao in module Movimento for this screen and the current branch's Ordem.
    ''' </summary>
    Sub Grava_Log(Descricao As String, Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)

        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(
                                                        S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Movimento,
                                                        Tela_Enum,
                                                        Tipo,
                                                        S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log.Alteracao,
                                                        Descricao, 0, 0, "", Ambiente.Filial_Atual.Instancia.Ordem, 0, False)

    End Sub


    Private Sub Gravar_Log_V2(Mensagem_Log As String)
        ' Every entry written this way is recorded as a CONSULTAR action of the Vendas module on
        ' the NFe_Complementar screen.
        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Vendas, S9_Classe_Dados.Util.Log.Enum.Telas.NFe_Complementar, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.CONSULTAR, Mensagem_Log)
    End Sub
End Class

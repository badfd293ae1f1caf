' Code-behind for a docked screen that lists NFe documents addressed to the company and passes
' user actions to a Classe_NFe_Destinadas_Notas controller. Each async action awaits a controller
' method that returns a message string. An empty result means success; otherwise the text is shown
' in a dialog and the flow stops. Selecting a grid row sets the download and manifestation buttons
' from that row's codes, then asks the controller to load the record. Download and manifestation
' open separate panels that receive this screen. The constructor disables most inputs when the
' system reports no NFe support.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls

Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento.NFe

Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Imports S9_Classe_Dados.Util
Partial Public Class NfeDestinadasScreen
    Inherits JaltaRioTela_Acoplavel

    '-------------------------------------------------------------------
    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs
        Get
            ' Screen identifier passed to Arquivos_Ajuda.Abrir_Ajuda when F1 is pressed; the
            ' literal is converted to Tela_Origem_Logs.
            Return 180
        End Get
    End Property
    '-------------------------------------------------------------------
    Private WithEvents _Controlador As New Classe_NFe_Destinadas_Notas
    '-------------------------------------------------------------------
    ReadOnly Property Controlador As Classe_NFe_Destinadas_Notas
        Get
            Return _Controlador
        End Get
    End Property
    '-------------------------------------------------------------------
    Sub New()
        InitializeComponent()
        ' Data bindings on this screen resolve against the controller instance held in
        ' _Controlador, the same instance every handler below uses.
        Me.DataContext = Controlador

        ' Or evaluates both operands, so NFe.Tem_NFe is read even when the version check alone
        ' decides. When either condition holds, the filters, search, download, manifestation and
        ' three tabs are disabled; B_Consultar is not in this list.
        If Sistema.Instancia.Versao_ACP_Rodando = Versao_Shop.Inativo Or Not NFe.Tem_NFe Then

            Data_Inicial.IsEnabled = False
            Data_Final.IsEnabled = False
            B_Buscar.IsEnabled = False
            Indicador_Destinatario.IsEnabled = False
            Sit_Manifestacao.IsEnabled = False

            B_Download_NFe.IsEnabled = False
            B_Enviar_Manifestacao.IsEnabled = False

            Aba_Manifestacoes.IsEnabled = False
            Aba_Historico_Manifestacoes.IsEnabled = False
            Aba_Carta_Correcao.IsEnabled = False

        End If

        '--------------------------------------------------------
    End Sub
    '-------------------------------------------------------------------
    Private Async Sub Consultar_Sefaz()

        ' The controller returns an empty or null string on success and a user-facing message
        ' otherwise. On a message, the grid is not reloaded and focus returns to the consult
        ' button.
        Dim Retorno = Await Controlador.Consultar_Sefaz()
        If Not String.IsNullOrEmpty(Retorno) Then
            Await Dialogo.ShowAsync(Tela_Em_Si, Tela_Raiz, "Atenção", Retorno, estilo:=Dialogo.Botoes.Botao)
            B_Consultar.Focus()
            Return
        End If

        ' After a successful consult, the list is reloaded through the same path the search button
        ' uses.
        Buscar_Registros()


    End Sub
    '-------------------------------------------------------------------
    Private Async Sub Buscar_Registros()
        ' Same contract as Consultar_Sefaz: a non-empty return is shown in a dialog, and focus
        ' goes back to B_Buscar.
        Dim Retorno = Await Controlador.Buscar_Registros()
        If Not String.IsNullOrEmpty(Retorno) Then
            Await Dialogo.ShowAsync(Tela_Em_Si, Tela_Raiz, "Atenção", Retorno, estilo:=Dialogo.Botoes.Botao, Item_Focar:=B_Buscar)
            B_Buscar.Focus()
            Return
        End If
    End Sub
    '-------------------------------------------------------------------
    'Carrega NFe baseado no numero da Chave, caso exista
    Private Async Sub Localizar_Registro(Ordem As Integer)
        ' Called from the selection handler with the row's Ordem. As an Async Sub it is not
        ' awaited there, so the handler returns before the record finishes loading.
        Dim Mensagem_Busca = Await Controlador.Localizar_Registro(Ordem)
        If Not String.IsNullOrEmpty(Mensagem_Busca) Then
            Await Dialogo.ShowAsync(Tela_Em_Si, Tela_Raiz, "Atenção", Mensagem_Busca, estilo:=Dialogo.Botoes.Botao, Item_Focar:=B_Buscar)
            Return
        End If
    End Sub
    '-------------------------------------------------------------------
    'Exporta XML de Envio para pasta USER < User < Arquivos_Trabalho
    Private Async Sub Exportar_XML_NFe(Item As NFe_Destinadas_Notas)

        ' Triggered by the grid column button; a dialog appears only when the controller returns a
        ' message.
        Dim Msg_Exp = Await Controlador.Exportar_XML_NFe(Item)

        If Not String.IsNullOrEmpty(Msg_Exp) Then
            Await Dialogo.ShowAsync(Tela_Em_Si, Tela_Raiz, "Atenção", Msg_Exp, estilo:=Dialogo.Botoes.Botao, Item_Focar:=B_Buscar)
            Return
        End If

    End Sub
    '-------------------------------------------------------------------
    'Verifica se ACB "Manifestacao / Download_NFe" pode estar ativo ou não
    Sub Verificar_Disponibilidade_Acoes_NFe(NFe As NFe_Destinadas_Notas)
        ' Manifestation is allowed unless the row's code matches Nao_Conhecida_ou_Nao_Realizada or
        ' Desconhecimento. Both enum codes go through CInt, so Contains compares integers.
        B_Enviar_Manifestacao.IsEnabled = Not {CInt(Situacao_Manifestacao_Consulta.Nao_Conhecida_ou_Nao_Realizada.Ler_Codigo()), CInt(Situacao_Manifestacao_Consulta.Desconhecimento.Ler_Codigo())}.Contains(NFe.Codigo_Situacao_Manifestacao)
        ' By De Morgan this means the code equals Nao_Conhecida_ou_Nao_Realizada and NFe_Zip is
        ' empty. With that code and no zip: Not (False OrElse False) = True, enabled. With the
        ' same code and a stored zip: Not (False OrElse True) = False, disabled.
        B_Download_NFe.IsEnabled = Not (CInt(Situacao_Manifestacao_Consulta.Nao_Conhecida_ou_Nao_Realizada.Ler_Codigo()) <> NFe.Codigo_Situacao_Manifestacao OrElse Not String.IsNullOrEmpty(NFe.NFe_Zip))
    End Sub
    '-------------------------------------------------------------------
    'Metodo para Buscar_Registros
    Private Sub B_Buscar_Click(sender As Object, e As RoutedEventArgs) Handles B_Buscar.Click
        Buscar_Registros()
    End Sub
    '-------------------------------------------------------------------
    Private Sub B_Download_NFe_Click(sender As Object, e As RoutedEventArgs) Handles B_Download_NFe.Click
        ' The click repeats the checks of Verificar_Disponibilidade_Acoes_NFe and adds a
        ' cancelled-NFe check. The checks run in this order, each with its own message: no
        ' selection, manifestation situation, cancelled NFe, already downloaded.
        If DataGrid_Notas.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos uma nota.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
                           B_Download_NFe, Nothing, "", TextAlignment.Center, False, True, False)
            Return
        End If
        ' CType throws if the selected item is not an NFe_Destinadas_Notas.
        Dim Registro_Selecionado = CType(DataGrid_Notas.SelectedItem, S9_Classe_Dados.NFe_Destinadas_Notas)

        If Registro_Selecionado.Codigo_Situacao_Manifestacao <> CInt(Situacao_Manifestacao_Consulta.Nao_Conhecida_ou_Nao_Realizada.Ler_Codigo()) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Situação da Manifestação não permite realzar o Download.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
            B_Download_NFe, Nothing, "", TextAlignment.Center, False, True, False)
            Return
        End If

        If Registro_Selecionado.Codigo_Situacao_NFe = Situacao_NFe_Consulta.Cancelada.Ler_Codigo() Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Não é permitido fazer o Download de NF-e Cancelada.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
            B_Download_NFe, Nothing, "", TextAlignment.Center, False, True, False)
            Return
        End If

        '-------------------------------------------------------------------------------
        'NF-e já Baixada devemos exportar o Arquivo.
        If Not String.IsNullOrEmpty(Registro_Selecionado.NFe_Zip) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "NF-e já baixada. Exportar pela coluna Exportar XML.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing,
                B_Download_NFe, Nothing, "", TextAlignment.Center, False, True, False)
            Return
        End If
        '-------------------------------------------------------------------------------

        Controlador.Informacoes_Download = Nothing

        ' The controller's download fields are cleared before the panel opens, so a new download
        ' does not start with XML left from a previous one.
        Controlador.Download_XML_Envio = String.Empty
        Controlador.Download_XML_Retorno = String.Empty

        ' The panel receives this screen instance and is shown over Tela_Raiz and Tela_Em_Si by
        ' Modulo_Animacoes.
        Dim Tela_Download_NFe = New UC_NFe_Destinadas_Manifestacoes_Download_NFe(Me)
        Modulo_Animacoes.Exibir_Tela(Tela_Download_NFe, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub
    '-------------------------------------------------------------------
    Private Sub B_Enviar_Manifestacao_Click(sender As Object, e As RoutedEventArgs) Handles B_Enviar_Manifestacao.Click

        Dim Tela_Envio_Download = New UC_NFe_Destinadas_Manifestacoes_Enviar_Manifestacao(Me)
        ' The event type is preset to Ciencia da Operacao and Nova_Linha is called before the
        ' panel is shown, so each opening starts from that event type.
        Controlador.Controlador_Eventos.Evento_Manifestacao_Destinatario = Tipo_Evento.Manifestacao_Ciencia_da_Operacao
        Controlador.Controlador_Eventos.Nova_Linha()
        Modulo_Animacoes.Exibir_Tela(Tela_Envio_Download, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        '-------------------------------------------------------------------------------

    End Sub
    '-------------------------------------------------------------------
    Private Sub DataGrid_Notas_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGrid_Notas.SelectionChanged

        ' With no selection, the controller is reset through Nova_Linha. Otherwise the buttons are
        ' updated at once and the record loads asynchronously.
        If DataGrid_Notas.SelectedItem Is Nothing Then
            Controlador.Nova_Linha()
        Else
            Dim Selecionado = CType(DataGrid_Notas.SelectedItem, S9_Classe_Dados.NFe_Destinadas_Notas)
            '-------------------------------------------------------------------------------------------------------------
            Verificar_Disponibilidade_Acoes_NFe(Selecionado)
            Localizar_Registro(Selecionado.Ordem)

        End If

    End Sub
    '-------------------------------------------------------------------
    Private Sub IdealSoftDataGridColuna_Botao_Botao_Clicado(sender As Object, e As Botao_Clicado_EventArgs)
        '-----------------------------------------------------------------------------------------------------
        'Exporta XML de envio
        Dim Item = CType(e.Item, S9_Classe_Dados.NFe_Destinadas_Notas)
        ' Not awaited; any export message is shown inside Exportar_XML_NFe.
        Exportar_XML_NFe(Item)

    End Sub
    '-------------------------------------------------------------------
    Private Sub B_AJuda_Indicador_Destinatario_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_AJuda_Indicador_Destinatario.MouseUp
        ' A Static local in an instance method keeps one value per screen instance across calls,
        ' so the popup reference survives between clicks.
        Static _indicatorHelpPopup As Ajuda_NFe_Destinadas_Indicador_Destinatario

        ' A new popup is created only when none exists or the last one is closed, so repeated
        ' clicks while it is open do not stack popups.
        If _indicatorHelpPopup Is Nothing OrElse _indicatorHelpPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then

            _indicatorHelpPopup = New Ajuda_NFe_Destinadas_Indicador_Destinatario
            _indicatorHelpPopup.Mostrar(Me, B_AJuda_Indicador_Destinatario, Nothing)

        End If

    End Sub
    '-------------------------------------------------------------------
    Private Sub B_Consultar_Click(sender As Object, e As RoutedEventArgs) Handles B_Consultar.Click

        Consultar_Sefaz()

        '-------------------------------------------------------------------------------------------------------------

    End Sub
    '-------------------------------------------------------------------
    Private Sub Tela_NFe_Destinadas_Nova_Versao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled first and reset in Case Else, so only F1 is consumed and every
        ' other key keeps routing.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Else
                e.Handled = False
        End Select
    End Sub
    '-------------------------------------------------------------------
    Private Shadows Sub Tela_NFe_Destinadas_Nova_Versao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        'Possibilitando que o evento loaded do controle acoplavel seja executados apenas uma vez
        'Pois esse controle acoplavel fica dentro de uma seção de uma outra tela em aba, os eventos loadeds dessa tela ficam sendo executados,
        'toda vez que acessada essa seção pela tela principal
        Static _isInitialized As Boolean = False

        ' The flag is set on the first Loaded of this instance and never cleared, so code inside
        ' this If runs once even though Loaded fires on each revisit.
        If Not _isInitialized Then

            _isInitialized = True

        End If

    End Sub
    '-------------------------------------------------------------------
    Private Sub Ajuda_NFe_Destinadas_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Ajuda_NFe_Destinadas.MouseUp
        Static _nfeHelpPopup As Ajuda_NFe_Destinadas

        ' Same reuse rule as the indicator help: a new popup only when none exists or the previous
        ' one is closed.
        If _nfeHelpPopup Is Nothing OrElse _nfeHelpPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then

            _nfeHelpPopup = New Ajuda_NFe_Destinadas

            _nfeHelpPopup.Mostrar(Me, Me.Ajuda_NFe_Destinadas, Nothing)

        End If

    End Sub
    '-------------------------------------------------------------------
    Private Sub Gravar_Log(Mensagem_Log As String)
        ' Module, screen and action are fixed as NFE, NFE_Destinadas and Ajuda; only the message
        ' changes per call.
        Log.Log.Escrever(Log.[Enum].Modulo.NFE, Log.[Enum].Telas.NFE_Destinadas, Log.[Enum].Acao_INTERMEDIARIO.Ajuda, Mensagem_Log)
    End Sub

End Class

' A WPF screen that sends a correction letter for the NF-e of the current movement, then lets the
' user view its XML, start a replacement letter or print it. The movement controller passed in is
' the DataContext, and its fiscal-documents controller supplies the event controller that sends,
' clears and holds the letter line. After a send or a clear, Mostrar_Campos re-reads the event
' line and switches the buttons depending on whether a protocol is present. F2 sends and Escape
' hides the screen. Printing copies values from the movement, client and event lines into one
' report row and stamps it with the database server's clock.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Classes.Relatorio
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class Tela_NFe_Carta_Correcao
    Inherits UserControl

    '=================== CAMPOS  ===================
    Private _Controlador_Movimento As Classe_Movimento

    'Essas 3 variáveis são para que a entrada pela janela movimento seja feita
    'utilizando a mesma instância
    Private _Tela_Raiz_Pai As Grid
    Private _Tela_Em_Si_Pai As Grid

    ''' <summary>
    ''' Tags each log entry written through Grava_Log with this screen as its origin.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Tela_NFe_Carta_Correcao
        End Get
    End Property

    '=================== PROPRIEDADES ===================
    Protected WithEvents _Controlador_Documentos_Fiscas As Classe_Movimento_Documentos_Fiscais

    ''' <summary>
    ''' Resolved through the whole chain on every read, so it always follows the event controller
    ''' the fiscal-documents controller holds at that moment; a Nothing anywhere in the chain
    ''' throws.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_NFe_Eventos
        Get
            Return _Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos
        End Get
    End Property

    '=================== INICIALIZAÇÃO ===================
    Public Sub New(Controlador_Movimento As Classe_Movimento, Tela_Raiz_Pai As Grid, Tela_Em_Si_Pai As Grid,
                   Tipo_Evento As Enumerador.Movimento.NFe.Tipo_Evento)

        MyBase.New()

        ' Chamada necessária pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent() .
        _Controlador_Movimento = Controlador_Movimento
        _Controlador_Documentos_Fiscas = _Controlador_Movimento.Controlador_Documentos_Fiscais
        _Tela_Raiz_Pai = Tela_Raiz_Pai
        _Tela_Em_Si_Pai = Tela_Em_Si_Pai
        ' XAML bindings resolve against the movement controller, not against the event controller
        ' returned by Controlador.
        DataContext = Controlador_Movimento

    End Sub

    '=================== MÉTODOS ===================
    Public Sub Exibir_Dialogo(Titulo As String, Mensagem As String,
                              Optional Retorno_Foco As UIElement = Nothing,
                              Optional Dialogo_Erro As Boolean = False)

        ' When Retorno_Foco is given the dialog hands focus to it; the callback moves focus to the
        ' next element only when no target was given, so focus is not left on the closed dialog.
        Dialogo.Exibir(_Tela_Raiz_Pai, _Tela_Em_Si, Titulo, Mensagem, Nothing,
                       Nothing, False, "", Tamanhos_Dialogo_Modal.Media_Alt, Nothing, Retorno_Foco,
                       Sub()
                           If Retorno_Foco Is Nothing Then
                               MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                           End If
                       End Sub, "",
                       TextAlignment.Center, Dialogo_Erro, True, False)

    End Sub

#Region "EVENTOS KEYDOWN, CLICK E OUTROS"

    Private Sub Tela_Carta_Correcao_NFe_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F2 goes through the click handler rather than straight to Enviar_Dados, so the Shop 8
        ' check still applies; Handled stops the key from bubbling to parent screens.
        If e.Key = Key.F2 Then
            B_Enviar_Carta_Click(sender, e)
            e.Handled = True
        End If

        If e.Key = Key.Escape Then
            Modulo_Animacoes.Ocultar_Tela(Me)
            e.Handled = True
        End If
    End Sub

    Private Sub B_Enviar_Carta_Click(sender As Object, e As RoutedEventArgs) Handles B_Enviar_Carta.Click
        ' Sequences whose recording version starts with "8." are refused before any send, and
        ' focus returns to B_Voltar.
        If _Controlador_Movimento.Linha.Versao_Gravacao.StartsWith("8.") Then
            Exibir_Dialogo("Atenção", "Esta é uma sequência convertida do Shop 8. Não será possível enviar a carta de correção.",
                           B_Voltar)
        Else
            Enviar_Dados()
        End If

    End Sub

    Public Async Sub Enviar_Dados()
        ' The send runs on a worker thread so the screen stays responsive. A correction under 15
        ' characters, or the SEFAZ's refusal, is shown as the cancellation screen shows its errors.
        Try
            ' Any exception raised inside the worker is rethrown at the Await, so it reaches the
            ' Catch below on the UI thread.
            Await Task.Run(Sub() Controlador.Enviar_Carta_Correcao_NFe())
            ' Reached only on success; if the send stored a protocol, the send button hides and
            ' the post-send buttons appear. The log entry is likewise written only on success.
            Mostrar_Campos()
            Grava_Log("Carta de correção da NFe Chave '" & Controlador.Linha.Chave_NFe & "' enviada", S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Saida_Item)
        Catch ex As Exception
            Dim Controle_Foco_Erro As Control = Nothing
            ' Only these two validation failures point at the correction box and show the message
            ' on it; every other failure opens a dialog with no focus target, so focus moves to
            ' the next element.
            If TypeOf ex Is S9_Excecao.Excecoes.Validacao.Campo_Incorreto OrElse TypeOf ex Is S9_Excecao.Excecoes.Validacao.Tamanho_String_Maior_Que_Permitido Then
                Controle_Foco_Erro = Correcao
                Correcao.Mensagem_Erro = ex.Message
            End If
            Exibir_Dialogo("Atenção", ex.Message, Controle_Foco_Erro)
        End Try
        ' Runs after both success and failure, so the button is usable again for a retry.
        B_Enviar_Carta.IsEnabled = True
    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        Modulo_Animacoes.Ocultar_Tela(Me)
    End Sub

    Private Sub B_XML_Click(sender As Object, e As RoutedEventArgs) Handles B_XML.Click
        Try
            ' The XML viewer gets the event controller as its data and opens over this control's
            ' own grids, not over the parent grids.
            Dim Ver_XML_NFe As New Tela_Ver_XML(B_XML)
            Ver_XML_NFe.DataContext = Me._Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos
            Exibir_Tela(Ver_XML_NFe, Tela_Raiz, Tela_Em_Si)

        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message)
        End Try

    End Sub

    Private Sub B_Nova_Carta_Click(sender As Object, e As RoutedEventArgs) Handles B_Nova_Carta.Click
        Dim Mensagem = "Ao fazer uma nova carta de correção, a anterior será substituída." + vbNewLine +
        "Deseja continuar?"
        ' The answer arrives later through Dialogo_Concluido, so nothing is cleared inside this
        ' handler.
        Dim Dialogo As New Dialogo(_Tela_Raiz_Pai, _Tela_Em_Si_Pai, "Atenção", Mensagem, New String() {"Sim", "Não"},
                                   Nothing, False, "", Tamanhos_Dialogo_Modal.Media_Alt, Nothing, Nothing, False, "", True, False)
        AddHandler Dialogo.Dialogo_Concluido, AddressOf OnNewLetterDialogClosed
    End Sub

    Private Sub OnNewLetterDialogClosed(dialogo As Dialogo, d As Dialogo_Concluido_EventArgs)
        ' Only "Sim" clears the stored letter and shows the send button again; either answer
        ' returns focus to B_Nova_Carta.
        If dialogo.Botao_Selecionado = "Sim" Then
            _Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Limpar_Dados_Para_Nova_Carta_Correcao()
            Mostrar_Campos()
            B_Enviar_Carta.IsEnabled = True
        End If
        B_Nova_Carta.Focus()
    End Sub


#End Region

#Region "Validações de Entrada de Dados"

    Private Sub Tela_NFe_Carta_Correcao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Fields are switched before focus moves, so the first focusable element reflects whether
        ' the letter was already sent.
        Mostrar_Campos()
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    ''' <summary>
    ''' The correction box shows the letter; Enviar while the letter is not yet registered, Ver XML, Nova Carta and
    ''' Imprimir once it is.
    ''' </summary>
    Private Sub Mostrar_Campos()
        ' A missing event line counts as not sent, so the send button shows. Hidden rather than
        ' Collapsed keeps each button's layout space.
        Dim Enviada = Controlador.Linha IsNot Nothing AndAlso Not String.IsNullOrEmpty(Controlador.Linha.Protocolo_Evento)
        Correcao.Visibility = Visibility.Visible
        B_Enviar_Carta.Visibility = If(Enviada, Visibility.Hidden, Visibility.Visible)
        For Each Botao In {B_XML, B_Nova_Carta, B_Imprimir}
            Botao.Visibility = If(Enviada, Visibility.Visible, Visibility.Hidden)
        Next
    End Sub

#End Region

#Region "Relatorio"

    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click
        ' Either missing controller ends printing silently, with no message.
        If _Controlador_Movimento.Controlador_Documentos_Fiscais Is Nothing Then Return
        If _Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos Is Nothing Then Return

        Dim Item = New Modelo_Carta_Correcao_Relatorio()

        Item.Ambiente = _Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Linha.xAmbiente
        Item.Chave_Acesso = _Controlador_Movimento.Controlador_Documentos_Fiscais.Linha.Chave_Acesso
        Item.Codigo_Cli_For = _Controlador_Movimento.Controlador_Cli_For.Linha.Codigo
        Item.Condicoes = _Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Condicao_Uso
        Item.Correcao = _Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Linha.Texto
        Item.Data = _Controlador_Movimento.Linha.Data
        Item.Data_Hora_Protocolo = _Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Linha.Data_Recebimento_Evento
        ' The receiving state code and its UF abbreviation are joined with a space, as are the
        ' status code and description below.
        Item.Estado_Receptor = _Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Linha.Estado_Receptor & " " & _Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Linha.xUF
        Item.Nome_Cli_For = _Controlador_Movimento.Controlador_Cli_For.Linha.Nome
        Item.Numero_Protocolo = _Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Linha.Protocolo_Evento
        Item.Sequencia = _Controlador_Movimento.Linha.Sequencia
        Item.Situacao_Carta_Correcao = _Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Linha.Codigo_Status & " " & _Controlador_Movimento.Controlador_Documentos_Fiscais.Controlador_NFe_Eventos.Linha.Descricao_Status
        Item.Numero_Nota = _Controlador_Movimento.Controlador_Documentos_Fiscais.Linha.Numero

        Dim NFe As New Relatorio_Carta_Correcao
        NFe.Titulo.Text = "Carta de Correção"
        NFe.empresa1.Text = Ambiente.Sistema.Nome_Empresa
        NFe.filial1.Text = Ambiente.Filial_Atual.Instancia.Codigo & " " & Ambiente.Filial_Atual.Instancia.Nome

        Aplica_Imagem(NFe.imagem, NFe.imagem.Location, NFe.imagem.Size)

        'data e hora de impressao
        Using Contexto = S9_Classe_Dados.Util.ContextoFactory.Conectar
            ' Print date and time come from the database server rather than the local machine; the
            ' date part goes to Data and the full value to Hora.
            Dim Data_Hora_Servidor As Date = Contexto.MSSQL_GetDate
            NFe.Data.Value = Data_Hora_Servidor.Date
            NFe.Hora.Value = Data_Hora_Servidor
        End Using

        ' The report is opened with a single-row data source built above.
        S9_Classes.Relatorio.Abrir(New Modelo_Carta_Correcao_Relatorio() {Item}, NFe, False, Nothing, Nothing, "Shop Control 9", False)

    End Sub

#End Region

    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log)
        ' Every entry from this screen uses the registration module, normal level and the current
        ' branch's Ordem.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Modulo_Cadastro, Tela_Enum, Tipo,
                                            Funcoes_Util_Dados.Nivel_Log.Normal, Descricao,
                                            Nothing, Nothing, "", Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub
End Class

''' <summary>
''' One flat row of strings for the correction-letter report; B_Imprimir_Click fills every property
''' and passes one instance to the report.
''' </summary>
Public Class Modelo_Carta_Correcao_Relatorio

    Public Property Sequencia As String
    Public Property Data As String
    Public Property Chave_Acesso As String
    Public Property Codigo_Cli_For As String
    Public Property Nome_Cli_For As String
    Public Property Correcao As String
    Public Property Condicoes As String
    Public Property Ambiente As String
    Public Property Data_Hora_Protocolo As String
    Public Property Situacao_Carta_Correcao As String
    Public Property Estado_Receptor As String
    Public Property Numero_Protocolo As String
    Public Property Numero_Nota As String

End Class

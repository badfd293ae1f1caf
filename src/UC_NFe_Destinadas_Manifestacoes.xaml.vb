' User control that lists destined NF-e notes held by a Classe_NFe_Destinadas_Notas controller,
' which is also its DataContext, and lets the user search, send a manifestation, download and
' export them. Searches and row lookups both build header criteria from the two date pickers and
' the chosen manifestation situation, add item criteria, and pass them to the controller.
' Selecting a row sets which action buttons are enabled from the note's status, then loads that
' row by its Ordem. Download and send run asynchronously and report through Dialogo.Exibir, which
' needs Tela_Pai to be set first.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Utilitarios_Dados.Banco
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes

Partial Public Class UC_NFe_Destinadas_Manifestacoes
    Inherits UserControl

#Region "Controlador | Propriedades"

    Property Tela_Pai As Tela_NFe_Destinadas

    ''' <summary>
    ''' Created with the control, so the DataContext binding and every call here share one
    ''' controller instance for the control's whole life.
    ''' </summary>
    Private WithEvents _Controlador As New Classe_NFe_Destinadas_Notas
    Public ReadOnly Property Controlador As Classe_NFe_Destinadas_Notas
        Get
            Return _Controlador
        End Get
    End Property

#End Region

#Region "Construtores"

    Public Sub New()
        InitializeComponent()
        Me.DataContext = Controlador
    End Sub

#End Region

#Region "Métodos"

    Private Sub Buscar_Registros()
        ' The situation combo's selected item is cast to JaltaRioClasseItem_Dados and its code
        ' read through Ex_Enumeradores.Ler_Codigo; the middle criteria argument is always Nothing.
        Controlador.Buscar_Dados_Consulta_SQL(Criterios_Cabeçalho(Data_Inicial.SelectedDate,
                                                                  Data_Final.SelectedDate,
                                                                  CType(Ex_Enumeradores.Ler_Codigo(CType(Sit_Manifestacao.SelectedItem, JaltaRio_Classe_Dados.JaltaRioClasseItem_Dados)), Integer)),
                                              Nothing,
                                              Criterios_Itens())
    End Sub

    Private Sub Localizar_Registro(Ordem As Integer)
        ' Passes the same header and item criteria as Buscar_Registros, plus the Ordem that names
        ' the row to load.
        Controlador.Localizar_Dado_SQL(Ordem,
                                       Criterios_Cabeçalho(Data_Inicial.SelectedDate,
                                                           Data_Final.SelectedDate,
                                                           CType(Ex_Enumeradores.Ler_Codigo(CType(Sit_Manifestacao.SelectedItem, JaltaRio_Classe_Dados.JaltaRioClasseItem_Dados)), Integer)),
                                       Nothing,
                                       Criterios_Itens())
    End Sub

    Private Sub Exportar_XML_NFe(Item As NFe_Destinadas_Notas)
        Controlador.Exportar_XML_NFe(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Me, Item)
    End Sub

#End Region

#Region "Verificações"


    Public Sub Verificar_Disponibilidade_Acoes_NFe(NFe As NFe_Destinadas_Notas)
        ' Sending is disabled once the note is in Confirmação da Operação or Operação não
        ' Realizada; any other manifestation code leaves it enabled.
        Me.B_Enviar_Manifestacao.IsEnabled = Not ({CInt(Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.NFe.Situacao_Manifestacao_Consulta.Confirmação_da_Operação)),
                                             CInt(Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.NFe.Situacao_Manifestacao_Consulta.Operação_não_Realizada))}).Contains(NFe.Codigo_Situacao_Manifestacao)

        ' Download is enabled only for a confirmed note whose NFe_Zip is still empty, matching the
        ' checks made again in B_Download_NFe_Click.
        Me.B_Download_NFe.IsEnabled = If(CInt(Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.NFe.Situacao_Manifestacao_Consulta.Confirmação_da_Operação)) = NFe.Codigo_Situacao_Manifestacao AndAlso String.IsNullOrEmpty(NFe.NFe_Zip), True, False)

    End Sub

#End Region

#Region "Eventos | Botões"

    Private Sub B_Buscar_Click(sender As Object, e As RoutedEventArgs) Handles B_Buscar.Click
        Buscar_Registros()
    End Sub

    Private Sub B_Download_NFe_Click(sender As Object, e As RoutedEventArgs) Handles B_Download_NFe.Click

        ' Guards run in order: no selection, status not confirmed, note cancelled, already
        ' downloaded; the first that fails shows a warning and stops the download.
        If DataGrid_Notas.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Selecione ao menos uma nota.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Médio, Nothing, B_Download_NFe, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim NFe As NFe_Destinadas_Notas = CType(DataGrid_Notas.SelectedItem, NFe_Destinadas_Notas)

        If NFe.Codigo_Situacao_Manifestacao <> CInt(Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.NFe.Situacao_Manifestacao_Consulta.Confirmação_da_Operação)) Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Situação da Manifestação não permite realzar o Download.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Médio, Nothing, B_Download_NFe, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        If NFe.Codigo_Situacao_NFe = Ex_Enumeradores.Ler_Codigo(Enumerador.Movimento.NFe.Situacao_NFe_Consulta.Cancelada) Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Não é permitido fazer o Download de NF-e Cancelada.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Médio, Nothing, B_Download_NFe, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        If Not String.IsNullOrEmpty(NFe.NFe_Zip) Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "NF-e já baixada. Exportar pela coluna Exportar XML.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Médio, Nothing, B_Download_NFe, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' The controller's previous download information and request and response XML are cleared,
        ' so a new attempt does not start with data left from an earlier one.
        Controlador.Informacoes_Download = Nothing
        Controlador.Download_XML_Envio = String.Empty
        Controlador.Download_XML_Retorno = String.Empty

        ' The note is asked of the SEFAZ; its answer (or why it failed) is told.
        Baixar_NFe()

    End Sub

    Private Async Sub Baixar_NFe()
        ' A non-empty message is shown; the list is searched again either way, so the grid is
        ' refreshed after every attempt.
        Dim Mensagem = Await Controlador.Download_NFe()
        If Not String.IsNullOrEmpty(Mensagem) Then Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Download_NFe)
        Buscar_Registros()
    End Sub

    Private Async Sub B_Enviar_Manifestacao_Click(sender As Object, e As RoutedEventArgs) Handles B_Enviar_Manifestacao.Click
        ' The event type is always Ciência da Operação, whatever the selected note's status;
        ' Nova_Linha is called on the event controller after the type is set.
        Controlador.Controlador_Eventos.Evento_Manifestacao_Destinatario = Enumerador.Movimento.NFe.Tipo_Evento.Ciencia_da_Operação
        Controlador.Controlador_Eventos.Nova_Linha()
        ' The event is built and sent to the SEFAZ; its answer (or why it was not sent) is told.
        Dim Mensagem = New S9_Fiscal.Manifestacao().Gerar_XML(Controlador)
        ' An empty result from Gerar_XML means the XML was built, and only then is the send
        ' awaited; the dialog is shown in both cases.
        If Mensagem = "" Then Mensagem = Await Controlador.Enviar_Manifestacao()
        Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Enviar_Manifestacao)
    End Sub

#End Region

#Region "Eventos | Formulário"

    Private Sub DataGrid_Notas_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles DataGrid_Notas.SelectionChanged

        If DataGrid_Notas.SelectedItem Is Nothing Then
            ' With no row selected the controller is reset through Nova_Linha, and the button
            ' states are left as they were.
            Controlador.Nova_Linha()
            Exit Sub
        End If

        Dim NFe As NFe_Destinadas_Notas = CType(DataGrid_Notas.SelectedItem, NFe_Destinadas_Notas)

        Verificar_Disponibilidade_Acoes_NFe(NFe)
        Localizar_Registro(NFe.Ordem)

    End Sub

    Private Sub JaltaRioDataGridColuna_Botao_Botao_Clicado(sender As Object, e As Botao_Clicado_EventArgs)
        ' Raised by the grid's button column; the clicked row's item is cast to a note and its XML
        ' is exported.
        Exportar_XML_NFe(CType(e.Item, NFe_Destinadas_Notas))
    End Sub

#End Region

End Class

' A WPF user control that lists destined NF-e records in a grid, lets the user fetch them and
' query each selected note. One Classe_NFe_Destinadas controller is created with the control and
' bound as its DataContext. The grid's current selection is pushed into the controller's
' Item_Selecionado, which the XML viewer buttons read. Any error or status text returned by a call
' is shown in a modal dialog hosted by Tela_Pai; otherwise focus returns to the button that
' started it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class UC_NFe_Destinadas_Consultas_Notas_Sefaz

    ''' <summary>
    ''' Initialized with the field, so it already exists when the constructor binds it and is never
    ''' Nothing afterwards.
    ''' </summary>
    Private WithEvents _Controlador As New S9_Classes.Classe_NFe_Destinadas

    Public ReadOnly Property Controlador As S9_Classes.Classe_NFe_Destinadas
        Get
            Return _Controlador
        End Get
    End Property

    ''' <summary>
    ''' Must be set by the parent screen before any button is used, since dialogs and XML views
    ''' dereference its Tela_Raiz and Tela_Em_Si.
    ''' </summary>
    Public Property Tela_Pai As Tela_NFe_Destinadas

    Public Sub New()

        InitializeComponent()

        Me.DataContext = Controlador

    End Sub

#Region "Sub e Funcoes"

    ''' <summary>
    ''' Async Sub, so the click handler does not wait; selected notes are queried one after another,
    ''' each awaited before the next.
    ''' </summary>
    Private Async Sub Consultar_Sefaz()

        Dim Item As S9_Classe_Dados.NFe_Destinadas

        ' With nothing selected the loop simply does nothing; Cast throws if any selected row is
        ' not an NFe_Destinadas.
        For Each Item In (From obj In DirectCast(DataGrid_Retorno.Itens_Selecionados, IEnumerable).Cast(Of S9_Classe_Dados.NFe_Destinadas))

            ' Each note chosen is the one asked.
            Me.Controlador.Item_Selecionado = Item

            ' Asks for a single document with the "ConsultaPorEventos" layout and no event id or
            ' description filter.
            Dim retorno = Await Me.Controlador.Consultas.Manifestacao.Classe_Popular(
                Identificador_do_Leiaute:="ConsultaPorEventos",
                Qtd_Documentos_a_Consultar:="1", Id_Evento_com_50_Digitos:="", Valor_do_Filtro_de_Descricao_do_Evento:="")

            Dim msg = retorno.Pegar_Primeira_Mensagem_De_Erro_Ou_Status

            If Not String.IsNullOrEmpty(msg) Then

                S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", msg, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, B_Consultar, Nothing, "", TextAlignment.Center, False, True, False)

            Else

                B_Consultar.Focus()

            End If

        Next

    End Sub

    ''' <summary>
    ''' Public so the parent screen can also start a fetch; a 12-hour span is passed to Buscar_Tudo.
    ''' </summary>
    Public Async Sub Buscar_Registros()

        Dim Controle As Control = B_Buscar

        Dim retorno = Await Me.Controlador.Buscar_Tudo(TimeSpan.FromHours(12))

        Dim msg = retorno.Pegar_Primeira_Mensagem_De_Erro_Ou_Status

        If Not String.IsNullOrEmpty(msg) Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", msg, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)

        Else

            B_Buscar.Focus()

        End If

    End Sub

#End Region


#Region "Botões"

    Private Sub B_Buscar_Click(sender As Object, e As RoutedEventArgs) Handles B_Buscar.Click

        Buscar_Registros()

    End Sub

    Private Sub B_Consultar_Click(sender As Object, e As RoutedEventArgs) Handles B_Consultar.Click

        Consultar_Sefaz()

    End Sub

#End Region

    ''' <summary>
    ''' Enables the XML buttons only when a row is selected, so their handlers never read a Nothing
    ''' Item_Selecionado.
    ''' </summary>
    Private Sub DataGrid_Retorno_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGrid_Retorno.SelectionChanged

        If DataGrid_Retorno.SelectedItem Is Nothing Then

            Controlador.Item_Selecionado = Nothing

            B_Ver_XML_Envio.IsEnabled = False
            B_Ver_XML_Retorno.IsEnabled = False

        Else

            Dim Obj = DirectCast(DataGrid_Retorno.SelectedItem, S9_Classe_Dados.NFe_Destinadas)

            Controlador.Item_Selecionado = Obj

            B_Ver_XML_Envio.IsEnabled = True
            B_Ver_XML_Retorno.IsEnabled = True

        End If

    End Sub

    ''' <summary>
    ''' Kept so repeated clicks don't stack popups: a new one opens only when none exists yet or the
    ''' last one is closed.
    ''' </summary>
    Dim _ajudaIndicadorDestinatarioPopup As Ajuda_NFe_Destinadas_Indicador_Destinatario

    Private Sub B_AJuda_Indicador_Destinatario_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_AJuda_Indicador_Destinatario.MouseUp

        If _ajudaIndicadorDestinatarioPopup Is Nothing OrElse _ajudaIndicadorDestinatarioPopup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            _ajudaIndicadorDestinatarioPopup = New Ajuda_NFe_Destinadas_Indicador_Destinatario

            _ajudaIndicadorDestinatarioPopup.Mostrar(Me, B_AJuda_Indicador_Destinatario, Nothing)

        End If

    End Sub

    Private Sub B_Ver_XML_Envio_Click(sender As Object, e As RoutedEventArgs) Handles B_Ver_XML_Envio.Click

        ' Opens a viewer on the selected note's sent XML.
        Dim ObjFW As New Tela_Ver_XML(Controlador.Item_Selecionado.Xml_Envio, B_Ver_XML_Envio)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(ObjFW, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub B_Ver_XML_Retorno_Click(sender As Object, e As RoutedEventArgs) Handles B_Ver_XML_Retorno.Click

        ' Same as the send viewer, but with the XML that came back.
        Dim ObjFW As New Tela_Ver_XML(Controlador.Item_Selecionado.Xml_Retorno, B_Ver_XML_Retorno)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(ObjFW, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub


End Class

' Drives a screen for requesting the invalidation of a numbering range for NF-e or NFC-e
' documents. The constructor records the document type, switches the log/help identifier and title
' for NFC-e, and binds a Classe_NFe_Inutilizacao controller as DataContext so the XAML fields feed
' it. The invalidate button runs the controller's send off the UI thread and reports any exception
' in a dialog. F1, F5 and Escape map to help, new line and close.
Imports JaltaRioControls
Imports JaltaRioControls.JaltaRioComboBox
Imports JaltaRioControls.JaltaRioEntry
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports System.Drawing.Printing
Imports System.Threading.Tasks

Public Class Tela_NFe_Inutilizacao
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private _Identificacao_Documento As Enumerador.Movimento.Identificacao_Documento

    ''' <summary>
    ''' Starts as the NF-e value and is replaced only for NFC-e; help and logging both read it
    ''' through Tela_Enum.
    ''' </summary>
    Private _Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.NFE_Inutilizacao
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

#Region "Variaveis"

    Public WithEvents Controlador As Classe_NFe_Inutilizacao

#End Region

#Region "Construtor"

    Public Sub New(Identificacao_Documento As Enumerador.Movimento.Identificacao_Documento)
        InitializeComponent()

        _Identificacao_Documento = Identificacao_Documento

        ' Only NFC-e changes anything here; every other document type keeps the NF-e identifier,
        ' title and icon.
        If Identificacao_Documento = Enumerador.Movimento.Identificacao_Documento.NFC_e Then
            _Tela_Enum = Enumerador.Tela_Origem_Logs.NFCE_Inutilizacao

            Titulo.Text = "NFC-e - Inutilizar Numeração"
            Icone_Corporate.Visibility = Visibility.Collapsed
        End If

        ' Created after the type is known, so the controller and the bindings work on the same
        ' document kind.
        Controlador = New Classe_NFe_Inutilizacao(Identificacao_Documento)

        Me.DataContext = Controlador
    End Sub

#End Region

#Region "Metodos Genéricos"

    Public Sub Exibir_Dialogo(Titulo As String, Mensagem As String,
                              Optional Retorno_Foco As UIElement = Nothing,
                              Optional Dialogo_Erro As Boolean = False)
        ' When no element is given to regain focus, the callback moves focus to the next element
        ' instead.
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, Titulo, Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Retorno_Foco,
                       Sub()
                           If Retorno_Foco Is Nothing Then
                               Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                           End If
                       End Sub, "", TextAlignment.Center, Dialogo_Erro, True, False)
    End Sub

#Region "envio"

    Public Async Function Enviar_Dados() As Task
        Dim Erro As Exception = Nothing

        ' The send runs on the thread pool so the window stays responsive; the exception is stored
        ' rather than shown there, since the dialog must be built back on the UI thread after the
        ' Await. Success shows nothing here.
        Await Task.Run(Sub()
                           Try
                               Controlador.Enviar_Inutilizacao()
                           Catch ex As Exception
                               Erro = ex
                           End Try
                       End Sub)

        If Erro IsNot Nothing Then
            Exibir_Dialogo("Atenção", Erro.Message)
        End If
    End Function

#End Region

#End Region

#Region "Atalhos"

    Private Sub Tela_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and cleared in Case Else, so keys not listed keep routing
        ' normally.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F5
                ' Honours the button's enabled state, so the shortcut can't bypass it.
                If B_Novo.IsEnabled Then B_Novo_Click(Nothing, Nothing)
            Case Key.Escape
                If Botoes_Controle_Tela.IsEnabled Then Me.Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#Region "Eventos"

    Private Sub Tela_Carregada() Handles Me.Loaded
        Numero_Inicial.Focus()
    End Sub

    Private Async Sub B_Inutilizar_Click(sender As Object, e As RoutedEventArgs) Handles B_Inutilizar.Click
        Await Enviar_Dados()
    End Sub

    Private Sub B_Ver_XML_Click(sender As Object, e As RoutedEventArgs) Handles B_Ver_XML.Click
        Try
            Dim Tela_Ver_XML As New Tela_Ver_XML(B_Ver_XML)

            Modulo_Animacoes.Exibir_Tela(Tela_Ver_XML, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Tela_Ver_XML.B_Voltar)
        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message)
        End Try
    End Sub

    Private Sub B_Novo_Click(sender As Object, e As RoutedEventArgs) Handles B_Novo.Click
        Me.Controlador.Nova_Linha()
        ' A new line makes invalidation available again and returns the cursor to the first
        ' number.
        B_Inutilizar.IsEnabled = True
        Numero_Inicial.Focus()
    End Sub

#End Region

#Region "Logs"

    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log)
        ' Tagging with Tela_Enum keeps NF-e and NFC-e entries apart, under the current branch's
        ' Ordem.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Nenhum, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Normal, Descricao, 0L, 0.0, "", Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub
#End Region
End Class

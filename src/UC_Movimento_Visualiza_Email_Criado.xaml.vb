' A WPF user control that shows the email built by a Classe_Email_Envio_Detalhado controller in a
' read-only text control overlay and lets the user proceed, print or close. The constructor styles
' the borders for the given module and binds the controller as DataContext. On the first Loaded
' event the overlay is created, and once its inner text control has loaded, the controller's
' Mensagem_HTML is shown in it. Proceeding writes the editor's HTML back into the controller,
' raises Prosseguiu and hides the control. Closing raises Fechou only after the hide animation.
Imports System.ComponentModel
Imports System.Windows
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Ambiente
Imports JaltaRio_Funcoes

''' <summary>
''' Interaction logic for UC_Movimento_Visualiza_Email_Criado.xaml
''' </summary>
Partial Public Class UC_Movimento_Visualiza_Email_Criado
    ''' <summary>
    ''' Shared by every handler: its Mensagem_HTML is read when the view loads and overwritten when
    ''' the user proceeds.
    ''' </summary>
    Private _Controlador As Classe_Email_Envio_Detalhado

    Public Sub New(ByVal Controlador As Classe_Email_Envio_Detalhado,
                   ByVal Nome_Tela As String,
                   ByVal Nome_Layout As String,
                   Optional Borda_Fundo_Modulo As Ambiente.Estilo_Borda_Fundo_Modulos = Ambiente.Estilo_Borda_Fundo_Modulos.Movimento)

        ' This call is required by the designer.
        InitializeComponent()

        _Controlador = Controlador

        ' Only Financeiro and Movimento set a strip background; any other module value leaves the
        ' XAML default.
        Select Case Borda_Fundo_Modulo

            Case Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro

                Borda_Faixa.Background = Me.FindResource("Cor_Simples_Fundo_Financeiro")

            Case Ambiente.Estilo_Borda_Fundo_Modulos.Movimento

                Borda_Faixa.Background = Me.FindResource("Cor_Simples_Fundo_Movimento")


        End Select

        ' The outer border style is looked up in Bordas_Shapes.xaml under the name Ler_Nome gives
        ' for the module value, so each module needs a style with that key.
        Dim Estilo = Dicionario_Recursos("/S9_Recursos;component/Bordas_Shapes.xaml", JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Borda_Fundo_Modulo))
        Borda_Externa.Style = Estilo

        Text_Tela.Text = Nome_Tela
        Text_Layout.Text = Nome_Layout

        Me.DataContext = Controlador

        ' The print button is hidden while Executando_Fiscal is set.
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            B_Imprimir.Visibility = Visibility.Collapsed
        End If

    End Sub

    ''' <summary>
    ''' Stays Nothing until the first Loaded event builds the overlay, and both the proceed and
    ''' print handlers use it.
    ''' </summary>
    Private _TXTextControl_Overlay As TextControlOverlay

    Public Property TXTextControl_Overlay As TextControlOverlay
        Get
            Return _TXTextControl_Overlay
        End Get
        Private Set(value As TextControlOverlay)
            _TXTextControl_Overlay = value
        End Set
    End Property

#Region "INITIALIZE"

#End Region

#Region "ROTINAS DE RECURSOS"
    ''' <summary>
    ''' Reloads the whole dictionary on each call and returns the entry as an untyped Object.
    ''' </summary>
    Private Function Dicionario_Recursos(ByVal url As String, item As String)

        Dim uri As New Uri(url, UriKind.Relative)

        Dim dic As ResourceDictionary = CType(Application.LoadComponent(uri), ResourceDictionary)

        Dim ret_image As New Object

        ret_image = dic.Item(item)

        Return ret_image

    End Function
#End Region

#Region "TROCA DE INFORMACOES COM OS USERCONTROLS E TELAS"


    Public Event Prosseguiu()

#End Region

#Region "BOTOES E CONTROLES"

    Private Sub B_Prosseguir_Click() Handles B_Prosseguir.Click

        Dim O_Formato_Mensagem = TXTextControl.StringStreamType.HTMLFormat

        TXTextControl_Overlay.TextControl.Save(_Controlador.Mensagem_HTML, O_Formato_Mensagem)

        Dim imagem_configuracao = _Controlador.Retorna_Imagem_Configuracao()

        ' The configured image is added only when one exists and the saved HTML has no img tag
        ' yet, so it is not added twice. Plain And evaluates both sides.
        If Not String.IsNullOrEmpty(imagem_configuracao) And _Controlador.Mensagem_HTML.Contains("<img") = False Then
            _Controlador.Carrega_Mensagem_Email_Com_Imagem(_Controlador.Mensagem_HTML)
        End If


        If _Controlador.Mensagem_HTML.Contains("file:///") Then
            _Controlador.Mensagem_HTML = _Controlador.Mensagem_HTML.Replace("file:///", "")
        End If

        ' Listeners run before the hide animation starts and can still read the updated
        ' Mensagem_HTML.
        RaiseEvent Prosseguiu()

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub


    Private Sub UC_Movimento_Visualiza_Email_Criado_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' F2 acts like the proceed button, but only while that button is enabled.
        If e.Key = Input.Key.F2 Then
            If Me.B_Prosseguir.IsEnabled Then
                e.Handled = True
                B_Prosseguir.Focus()
                B_Prosseguir_Click()
            End If

        ElseIf e.Key = Input.Key.Escape Then
            e.Handled = True
            ' Escape goes through the header's close, which reaches Cabecalho_Antes_Fechar and its
            ' animated close.
            Cabecalho.Fechar()
        End If
    End Sub


#End Region

#Region "CONTROLES DE ESPELHO"

    Private Sub UC_Movimento_Visualiza_Email_Criado_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The static flag makes sure the overlay is built only once, even if Loaded fires again.
        Static Ja_Carregado As Boolean

        If Ja_Carregado Then Return
        Ja_Carregado = True

        Dim _Window_Parent As Window = Arvore_Visual.Localiza_Visual_Parent(Of Window)(Me, Nothing)

        TXTextControl_Overlay = New TextControlOverlay(Me.HTML_PlaceHolder, _Window_Parent, True)

        TXTextControl_Overlay.TextControl.EditMode = TXTextControl.EditMode.ReadOnly

        ' The HTML is loaded only after the inner text control reports Loaded.
        AddHandler Me.TXTextControl_Overlay.TextControl.Loaded,
            Sub()
                Dim Carregar_Mensagem As New UiCallback(
                    Sub()
                        TXTextControl_Overlay.TextControl.Load(_Controlador.Mensagem_HTML, TXTextControl.StringStreamType.HTMLFormat)

                        If TXTextControl_Overlay.TextControl.Paragraphs.Count > 0 Then

                            For Each p As TXTextControl.Paragraph In TXTextControl_Overlay.TextControl.Paragraphs
                                ' Paragraph spacing is set to zero and zoom to 90 for a compact
                                ' preview.
                                p.Format.TopDistance = 0
                                p.Format.BottomDistance = 0
                            Next

                        End If

                        TXTextControl_Overlay.TextControl.ZoomFactor = 90
                    End Sub)

                Carregar_Mensagem.Invoke()
            End Sub

        Me.B_Prosseguir.Focus()
    End Sub

    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click

        ' Printing runs only under a main window whose type name contains "Menu_3", because the
        ' parent menu items are then read from it by property name through reflection.
        If System.Windows.Application.Current.MainWindow.GetType().Name.Contains("Menu_3") = False Then
            Exit Sub
        End If

        Dim Visualizacao_Impressao As New S9_Telas.Tela_Ver_Impressao(Me.TXTextControl_Overlay.TextControl)

        Dim Info_Tela = System.Windows.Application.Current.MainWindow.GetType().GetProperty("SubMenu_Movimento_Encomendas_Encomendas")
        Dim Tela_Pai = CType(Info_Tela.GetValue(System.Windows.Application.Current.MainWindow), JaltaRioControls.JaltaRioMenu_Principal_Item)
        Info_Tela = System.Windows.Application.Current.MainWindow.GetType().GetProperty("Menu_Principal")
        Dim Menu_Principal = CType(Info_Tela.GetValue(System.Windows.Application.Current.MainWindow), JaltaRioControls.JaltaRioMenu_Principal)

        Visualizacao_Impressao.Configurar(Menu_Principal, Tela_Pai, "Visualizar Impressão", True)

        Visualizacao_Impressao.Desacoplar()

    End Sub

#End Region

#Region "FECHA A JANELA"

    Public Event Fechou()

    Private Sub Cabecalho_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Cabecalho.Antes_Fechar
        ' The header's own close is cancelled so the hide animation runs first. Fechou is raised
        ' from its completion callback.
        e.Cancelar = True

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True,
            Sub()
                RaiseEvent Fechou()
            End Sub, False, Nothing)
    End Sub

#End Region
End Class

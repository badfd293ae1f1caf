' Searches chat conversations for administration through a Classe_Chat_Conversas controller, 20
' results per page. The search and page handlers set _Pesquisando, show a wait overlay, then call
' Pesquisar, which asks the controller for a new search or another page. The controller's
' Pesquisa_Concluida event hides the overlay on the UI thread and clears the flag, so only one
' request runs at a time. Two helpers below decide how messages render: a converter keyed on a
' sender code and a template selector keyed on Tipo.
Imports System.Data.Entity
Imports System.Globalization
Imports System.Data.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Sync_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls


Partial Public Class Tela_Administracao_Chat
    Inherits JaltaRioTela_Acoplavel

#Region "Declarações"

    Private _Tela_Espera As New Espera_Circular With {.Focusable = False, .IsTabStop = False}
    ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return S9_Ambiente.Enumerador.Tela_Origem_Logs.TEla_Chat
        End Get
    End Property
    ''' <summary>
    ''' Built at field initialisation, so the property's Nothing check only acts if the field is
    ''' later cleared; WithEvents lets Pesquisa_Concluida be handled below.
    ''' </summary>
    Private WithEvents _Controlador_Conversas As New Classe_Chat_Conversas(0)
    ReadOnly Property Controlador_Conversas As Classe_Chat_Conversas
        Get
            If IsNothing(_Controlador_Conversas) Then _Controlador_Conversas = New Classe_Chat_Conversas(0)
            Return _Controlador_Conversas
        End Get
    End Property
    ''' <summary>
    ''' True from the moment a request starts until Pesquisa_Concluida clears it; every entry point
    ''' returns early while it is set.
    ''' </summary>
    Private _Pesquisando As Boolean
    Enum Movimento_Pagina
        Nada
        Proxima
        Anterior
    End Enum

#End Region

    Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada InitializeComponent().

        Me.Lista_Busca.DataContext = _Controlador_Conversas

        ' Set after binding, so the list's DataContext is the same controller instance that pages
        ' by 20.
        Controlador_Conversas.Qtde_Por_Pagina = 20

    End Sub

#Region "Subs e Funções"

    ''' <summary>
    ''' Nada starts a fresh search with Texto, while the other options only move through the current
    ''' result pages. Callers show the wait overlay before calling this.
    ''' </summary>
    Private Sub Pesquisar(Opcao As Movimento_Pagina, Optional Texto As String = "")
        Me._Pesquisando = True

        If Opcao = Movimento_Pagina.Nada Then
            _Controlador_Conversas.Pesquisar_Administracao_Chat(Texto)
        ElseIf Opcao = Movimento_Pagina.Anterior Then
            _Controlador_Conversas.Pagina_Anterior()
        ElseIf Opcao = Movimento_Pagina.Proxima Then
            _Controlador_Conversas.Proxima_Pagina(False)
        End If

    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' BeginInvoke queues the overlay, focus and flag reset on the UI thread, whatever thread
    ''' raised the event.
    ''' </summary>
    Private Sub _Controlador_Conversas_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador_Conversas.Pesquisa_Concluida
        e.Handled = True

        Me.Dispatcher.BeginInvoke(
            Sub()

                Modulo_Animacoes.Ocultar_Tela(_Tela_Espera, 300)
                Me.Buscar.Focus()

                Me._Pesquisando = False

            End Sub
        )

    End Sub

    ''' <summary>
    ''' Copies the search text to the result label before searching, so the label shows what was
    ''' searched even while results load.
    ''' </summary>
    Private Sub Buscar_Clicou_Lupa() Handles Buscar.Clicou_Lupa
        If Me._Pesquisando Then Exit Sub

        Me._Pesquisando = True

        Me.L_Resultado_Busca_Texto.Text = Me.Buscar.Text

        Modulo_Animacoes.Exibir_Tela(_Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, Nothing, Nothing, True, Nothing)

        Pesquisar(Movimento_Pagina.Nada, Me.Buscar.Text)

    End Sub

    Private Sub Botao_Volta_Pagina_Click() Handles Botao_Volta_Pagina.Click
        ' Before the first page (or any search) the controller reads nothing and raises no
        ' Pesquisa_Concluida, so the wait overlay would never leave.
        If Me._Pesquisando OrElse Controlador_Conversas.Pagina_Atual <= 1 Then Exit Sub

        Me._Pesquisando = True

        Modulo_Animacoes.Exibir_Tela(_Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, Nothing, Nothing, True, Nothing)

        Me.Buscar.Focus()

        Pesquisar(Movimento_Pagina.Anterior)

    End Sub

    Private Sub Botao_Avanca_Pagina_Click() Handles Botao_Avanca_Pagina.Click
        ' Past the last page (or before any search) likewise.
        If Me._Pesquisando OrElse Controlador_Conversas.Ultima_Pagina Then Exit Sub

        Me._Pesquisando = True

        Modulo_Animacoes.Exibir_Tela(_Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, Nothing, Nothing, True, Nothing)

        Pesquisar(Movimento_Pagina.Proxima)

    End Sub

    Private Sub Tela_Administracao_Chat_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Buscar.Focus()
    End Sub

    ''' <summary>
    ''' Handled is set first and reset only for unmapped keys, so mapped keys don't reach child
    ''' controls. F7 and F8 respect the buttons' IsEnabled, and the click handlers still apply their
    ''' own guards.
    ''' </summary>
    Private Sub Tela_Administracao_Chat_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F7
                If Me.Botao_Volta_Pagina.IsEnabled Then Botao_Volta_Pagina_Click()
            Case Key.F8
                If Me.Botao_Avanca_Pagina.IsEnabled Then Botao_Avanca_Pagina_Click()
            Case Key.Escape
                Me.Botoes_Controle_Tela.Fechar()
            Case Key.F3
                Me.Buscar.Focus()
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

End Class

#Region "Converters"

''' <summary>
''' For a String value, "E", "R" and "A" return Tipo_Envio, Tipo_Recebimento and Tipo_Aviso. These
''' untyped properties are set wherever the converter is declared. Any other code, and any
''' non-String value, returns Nothing.
''' </summary>
Public Class Converter_Chat_Minha_Mensagem_Dois_Valores : Implements IValueConverter

    Property Tipo_Envio
    Property Tipo_Recebimento
    Property Tipo_Aviso

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert

        If Not TypeOf (value) Is String Then
            Return Nothing
        End If

        Select Case DirectCast(value, String)
            Case "E" : Return Tipo_Envio
            Case "R" : Return Tipo_Recebimento
            Case "A" : Return Tipo_Aviso
            Case Else : Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Always returns Nothing, so the converter only serves one-way bindings.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing

    End Function

End Class

#End Region

''' <summary>
''' Tipo "C" gets the Template_Conversa resource and every other Tipo gets Template_Aviso. The
''' resource is looked up from the container upward, and FindResource throws if the key is missing.
''' </summary>
Public Class Template_Conversa : Inherits DataTemplateSelector

    Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As System.Windows.DataTemplate

        ' DirectCast throws if the item isn't a View_Chat_Mensagens, so the selector only suits
        ' lists of that type.
        Dim Value = DirectCast(item, S9_Classe_Dados.View_Chat_Mensagens)
        Dim Resources = DirectCast(container, FrameworkElement)

        If Value.Tipo = "C" Then
            Return DirectCast(Resources.FindResource("Template_Conversa"), System.Windows.DataTemplate)
        Else
            Return DirectCast(Resources.FindResource("Template_Aviso"), System.Windows.DataTemplate)
        End If

    End Function

End Class

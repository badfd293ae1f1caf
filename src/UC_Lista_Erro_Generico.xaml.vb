' Shows a list of exceptions in a modal panel with an OK button. The shared Exibir builds the
' control, which copies the exceptions into an observable collection bound to the list box, then
' hands it to the animation module over the given root and content grids, focusing OK through the
' callback it passes. Clicking OK hides the panel and moves focus back to the control given at
' construction.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_Lista_Erro_Generico

#Region "Variaveis/Propriedades"

    Public Property Lista_Erros As ObservableCollection(Of Exception)

    ''' <summary>
    ''' Focus target for the OK handler; it is called without a Nothing check, so callers must pass
    ''' a control.
    ''' </summary>
    Private _Retorno_Foco As Control

#End Region

#Region "Construtores"

    ''' <summary>
    ''' 2015.85.14
    ''' </summary>
    ''' <param name="Lista_Erros"></param>
    ''' <param name="Retorno_Foco"></param>
    Public Sub New(Lista_Erros As IEnumerable(Of Exception), Retorno_Foco As Control, Optional Borda_Fundo As Ambiente.Estilo_Borda_Fundo_Modulos = Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum)

        'Inicia componentes visuais
        Me.InitializeComponent()

        'Confere se iremos aplicar alguma borda/fundo
        Dim _Estilo As Object = Dicionario_Recursos("/S9_Recursos;component/Bordas_Shapes.xaml", JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Borda_Fundo))
        ' The style key is the name of the Borda_Fundo enum member, read from Bordas_Shapes.xaml;
        ' a lookup that finds nothing leaves the border's existing style in place.
        If _Estilo IsNot Nothing Then Borda_Externa.Style = _Estilo

        'Verifica lista de exceções e salva lista de erros
        Me.Lista_Erros = New ObservableCollection(Of Exception)(Lista_Erros)

        'Salva elemento para retorno de foco
        _Retorno_Foco = Retorno_Foco

        'Salva lista de erros no controle visual
        Me.ListBox_Erros.ItemsSource = Me.Lista_Erros

    End Sub


#End Region

#Region "Metodos Publicos"

    Private Function Dicionario_Recursos(url As String, item As String) As Object

        'Declara variaveis
        Dim _Url As Uri
        Dim _Dicionario As ResourceDictionary

        'Lê recurso solicitado
        _Url = New Uri(url, UriKind.Relative)
        ' The dictionary is loaded again on every call from the relative component path rather
        ' than cached.
        _Dicionario = CType(Application.LoadComponent(_Url), ResourceDictionary)

        'Busca item
        Dim _Resultado = New Object
        _Resultado = _Dicionario(item)
        Return _Resultado

    End Function

    Public Shared Sub Exibir(Lista_Erros As IEnumerable(Of Exception), Retorno_Foco As Control, Tela_Raiz As Grid, Tela_Em_Si As Grid, Optional Texto_Cabecalho As String = "Itens não importados", Optional Borda_Externa As Ambiente.Estilo_Borda_Fundo_Modulos = Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum)

        'Prepara conteudo
        Dim _User_Control = New UC_Lista_Erro_Generico(Lista_Erros, Retorno_Foco, Borda_Externa)
        ' Set after construction, so it replaces the header text from the XAML.
        _User_Control.Texto_Cabecalho.Text = Texto_Cabecalho

        'Exibe tela
        Modulo_Animacoes.Exibir_Tela(_User_Control, Tela_Raiz, Tela_Em_Si, True, , , True, Sub() _User_Control.B_Ok.Focus())

    End Sub

#End Region

#Region "Manipuladores de Eventos"

    ''' <summary>
    ''' Hides this panel and passes a callback that refocuses _Retorno_Foco.
    ''' </summary>
    Private Sub B_Ok_Click(sender As Object, e As RoutedEventArgs) Handles B_Ok.Click

        'Oculta tela
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() _Retorno_Foco.Focus(), False, Nothing)

    End Sub

#End Region

End Class

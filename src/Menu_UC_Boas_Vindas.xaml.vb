Imports S9_Classes

''' <summary>
''' Welcome panel: it holds the news panel (Menu_UC_Noticia) and starts the news check (Verificador_Noticias), which
''' mirrors the online feed into the local news shown; the panel's Atualizar checks again.
''' </summary>
Public Class Menu_UC_Boas_Vindas

    Private WithEvents _Noticias As New Menu_UC_Noticia
    Private WithEvents _Verificador As New Verificador_Noticias

    Public Sub New()
        InitializeComponent()
        Grid_Noticias.Children.Add(_Noticias)
    End Sub

    Private _Iniciado As Boolean

    Private Async Sub Menu_UC_Boas_Vindas_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If _Iniciado Then Exit Sub
        _Iniciado = True
        Await Mostrar_Noticias()
        _Verificador.Inicia_Verificador()
    End Sub

    Private Sub _Noticias_Atualizou() Handles _Noticias.Atualizou
        _Verificador.Inicia_Verificador()
    End Sub

    Private Sub _Verificador_Mudou_Valor(Novo_Valor As Object) Handles _Verificador.Mudou_Valor
        Dispatcher.BeginInvoke(Sub() Mostrar_Noticias())
    End Sub

    ''' <summary>
    ''' Shows the news kept locally (a database out of reach shows none): they are read off the UI thread, and the news
    ''' panel's list is refreshed on it.
    ''' </summary>
    Private Async Function Mostrar_Noticias() As Task
        Try
            Await Task.Run(Sub() Classe_Noticia.Instancia.Pesquisar())
            Classe_Noticia.Instancia.Envia_Propriedade_Alterada("Noticias_Pagina")
        Catch ex As Exception
            JaltaRio_Funcoes.ISDebug.Print(ex, "Mostrar_Noticias")
        End Try
    End Function

End Class

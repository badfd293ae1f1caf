' Binds a news panel to the shared Classe_Noticia instance and sets its Pagina_Atual to 1, 2 or 3
' as the page toggles are checked. Clicking a news item passes its link to Process.Start when the
' link is an absolute http or https address. The refresh button raises Atualizou.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classe_Dados
''' <summary>
''' Lógica interna para Menu_UC_Noticia.xaml
''' </summary>
Partial Public Class Menu_UC_Noticia
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    '|Construtores
    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()


    End Sub
#Region "Funções"
    Public Event Atualizou()
#End Region

#Region "Eventos"
    '|Eventos
    Private Sub Menu_UC_Noticia_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        DataContext = Classe_Noticia.Instancia
        ' Checking the first toggle runs Pagina_Checked, so each load sets the shared instance
        ' back to page 1.
        Pagina.IsChecked = True
    End Sub

    Private Sub Pagina_Checked(sender As Object, e As RoutedEventArgs) Handles Pagina.Checked
        Classe_Noticia.Instancia.Pagina_Atual = 1
    End Sub
    Private Sub Pagina2_Checked(sender As Object, e As RoutedEventArgs) Handles Pagina2.Checked
        Classe_Noticia.Instancia.Pagina_Atual = 2
    End Sub

    Private Sub Pagina3_Checked(sender As Object, e As RoutedEventArgs) Handles Pagina3.Checked
        Classe_Noticia.Instancia.Pagina_Atual = 3
    End Sub

    Private Sub Borda_Fundo_MouseUp(sender As Object, e As MouseButtonEventArgs)
        Try
            ' sender is typed Object, so DataContext is resolved late; an item that is not a
            ' Noticia throws, and the empty Catch below swallows the error.
            Dim nt = CType(sender.DataContext, Noticia)
            Dim endereco As Uri = Nothing
            ' Only absolute http or https links pass, after trimming; a relative path or a mailto
            ' address fails these checks and the click does nothing.
            If Not String.IsNullOrWhiteSpace(nt.Link) AndAlso
               Uri.TryCreate(nt.Link.Trim(), UriKind.Absolute, endereco) AndAlso
               (endereco.Scheme = Uri.UriSchemeHttp OrElse endereco.Scheme = Uri.UriSchemeHttps) Then
                Process.Start(endereco.AbsoluteUri)
            End If
        Catch ex As Exception

        End Try
    End Sub


    Private Sub ListBox_Noticias_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles ListBox_Noticias.DataContextChanged
    End Sub

    Private Sub B_Atualizar_Click(sender As Object, e As RoutedEventArgs) Handles B_Atualizar.Click
        ' This control only raises the event; any reload is left to the event's handlers.
        RaiseEvent Atualizou()
    End Sub

#End Region

End Class

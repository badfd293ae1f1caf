Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading

''' <summary>
''' STAND-IN for the source of the screen images screen (Tela_Imagens_Telas): pictures of the program's screens as
''' other computers show them, asked for by request messages ("Solicitar Imagens") and sent back over the network, their
''' answers arriving on another thread (hence the list's Dispatcher). No data of this program holds such a picture and
''' no other computer is reached: nothing is fetched, the request fails, the list stays empty and no image is shown.
''' </summary>
Public Class Classe_Imagens_Telas

    ''' <summary>The Dispatcher of the screen's list, through which the answers would be added to it.</summary>
    Public Property ListBox_Imagens_Dispatcher As Dispatcher

    ''' <summary>The images received: none.</summary>
    Public ReadOnly Property Lista_Imagens As New ObservableCollection(Of Object)

    ''' <summary>The image chosen in the list.</summary>
    Public Property Imagem_Atual As Object

    ''' <summary>The chosen image at full size: none.</summary>
    Public ReadOnly Property Imagem_Grande As ImageSource

    ''' <summary>The wait indicator: no answer is awaited, so it stays hidden.</summary>
    Public ReadOnly Property Mensagem_de_Espera As Visibility = Visibility.Collapsed

    ''' <summary>Sends the requests for the images: no other computer is reached, so nothing is requested.</summary>
    Public Sub Mensagens_Requisicao()
        Throw New Exception("Não foi possível solicitar as imagens das telas: nenhum outro computador é alcançado. Nenhuma imagem foi recebida.")
    End Sub

End Class

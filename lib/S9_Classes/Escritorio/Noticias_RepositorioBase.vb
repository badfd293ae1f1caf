Imports S9_Classe_Dados

''' <summary>
''' STAND-IN for the online news feed of the program's maker, a server outside this program: it is not reached, so
''' reading the news fails and there is no news (the local Noticia table stays as it is).
''' </summary>
Public Class Noticias_RepositorioBase

    ''' <summary>The news the feed publishes now.</summary>
    Public Function Consultar_Noticias() As List(Of Noticia)
        Throw New Exception("Não foi possível comunicar com o serviço de notícias. Nenhuma notícia foi lida.")
    End Function

End Class

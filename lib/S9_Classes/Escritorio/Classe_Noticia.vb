Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The news panel's state: the news kept locally (table Noticia, which the news check mirrors from the online feed),
''' newest first, one on each page of the panel, and the page shown (Pagina_Atual). One is shared by the panel
''' (Instancia).
''' </summary>
Public Class Classe_Noticia
    Inherits BindableBase

    Private Shared _Instancia As Classe_Noticia
    Private _Pagina_Atual As Integer = 1
    Private _Noticias As New List(Of Noticia)

    Public Shared ReadOnly Property Instancia As Classe_Noticia
        Get
            If _Instancia Is Nothing Then _Instancia = New Classe_Noticia
            Return _Instancia
        End Get
    End Property

    Public Property Pagina_Atual As Integer
        Get
            Return _Pagina_Atual
        End Get
        Set(value As Integer)
            SetProperty(_Pagina_Atual, value)
            Envia_Propriedade_Alterada("Noticias_Pagina")
        End Set
    End Property

    ''' <summary>The news of the page shown.</summary>
    Public ReadOnly Property Noticias_Pagina As List(Of Noticia)
        Get
            Return _Noticias.Skip(Pagina_Atual - 1).Take(1).ToList()
        End Get
    End Property

    ''' <summary>Reads the news kept locally.</summary>
    Public Sub Pesquisar()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            _Noticias = Contexto.Set(Of Noticia)().AsNoTracking().OrderByDescending(Function(N) N.Ordem).ToList()
        End Using
        Envia_Propriedade_Alterada("Noticias_Pagina")
    End Sub

End Class

Imports JaltaRio_Classe_Dados

''' <summary>
''' The news panel's state: the page of news shown (Pagina_Atual). One is shared by the panel (Instancia).
''' </summary>
Public Class Classe_Noticia
    Inherits BindableBase

    Private Shared _Instancia As Classe_Noticia
    Private _Pagina_Atual As Integer = 1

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
        End Set
    End Property

End Class

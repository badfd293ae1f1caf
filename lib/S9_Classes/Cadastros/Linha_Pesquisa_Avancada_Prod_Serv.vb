Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados

''' <summary>
''' A row of the advanced product search: the product or service read (Linha_Banco_Dados) and its main picture (Foto, the
''' image in Base64, read by Pesquisar_Foto for the layouts that show it).
''' </summary>
Public Class Linha_Pesquisa_Avancada_Prod_Serv
    Inherits BindableBase

    Public Property Linha_Banco_Dados As Prod_Serv

    Private _Foto As String
    Public Property Foto As String
        Get
            Return _Foto
        End Get
        Set(value As String)
            SetProperty(_Foto, value)
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(Linha_Banco_Dados As Prod_Serv)
        Me.Linha_Banco_Dados = Linha_Banco_Dados
    End Sub

End Class

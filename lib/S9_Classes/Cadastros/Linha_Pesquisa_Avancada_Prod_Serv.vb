Imports S9_Classe_Dados

''' <summary>
''' A row of the advanced product search: the product or service read (Linha_Banco_Dados).
''' </summary>
Public Class Linha_Pesquisa_Avancada_Prod_Serv

    Public Property Linha_Banco_Dados As Prod_Serv

    Public Sub New()
    End Sub

    Public Sub New(Linha_Banco_Dados As Prod_Serv)
        Me.Linha_Banco_Dados = Linha_Banco_Dados
    End Sub

End Class

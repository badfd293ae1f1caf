Imports S9_Classe_Dados
Imports System.Data.Linq.SqlClient
Imports S9_Excecao.Excecoes

''' <summary>
''' Placeholder for address lookup over Logradouros; declares no members.
''' </summary>
Partial Public Class Classe_Funcoes_Cep
    Inherits S9Classe_Dados(Of Logradouros)

End Class

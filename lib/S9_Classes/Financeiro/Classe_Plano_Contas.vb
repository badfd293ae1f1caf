Imports System.Collections.ObjectModel

''' <summary>
''' A node of the chart of accounts tree (screen Tela_Ver_Plano_Contas): the account of its level (Plano_Conta: a
''' Plano_Contas1, Plano_Contas2 or Plano_Contas3 row), its code and name, and the accounts of the next level under it.
''' </summary>
Public Class Classe_Plano_Contas

    Public Property Plano_Conta As Object
    Public Property Codigo As String
    Public Property Nome As String
    Public Property Plano_Contas_Filhos As New ObservableCollection(Of Classe_Plano_Contas)

End Class

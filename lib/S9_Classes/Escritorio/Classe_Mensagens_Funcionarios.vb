Imports System.Collections.ObjectModel
Imports S9_Classe_Dados

''' <summary>
''' The employees a message can be sent to (the messages screen's contacts and the recipients offered while writing),
''' their list typed as employees so the screens copy it into their own lists.
''' </summary>
Public Class Classe_Mensagens_Funcionarios
    Inherits S9Classe_Dados(Of Funcionarios)

    Public Sub New(Conexao As String, Caminho_ArqID As String)
        MyBase.New(Conexao, Caminho_ArqID)
    End Sub

    ''' <summary>The employees read by the last search (Nothing before the first).</summary>
    Public Shadows ReadOnly Property Lista As ObservableCollection(Of Funcionarios)
        Get
            Return TryCast(MyBase.Lista, ObservableCollection(Of Funcionarios))
        End Get
    End Property

End Class

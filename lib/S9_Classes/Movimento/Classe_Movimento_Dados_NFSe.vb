Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The NFS-e data of a movement (table Movimento_Dados_NFSe): setting Ordem_Movimento reads the data
''' of that movement, new data when it has none; Gravar_Linha writes them.
''' </summary>
Public Class Classe_Movimento_Dados_NFSe
    Inherits S9Classe_Dados(Of Movimento_Dados_NFSe)

    Private _Ordem_Movimento As Integer

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            ' The data read stay only for the same movement (the screens write the new movement's number on the row first).
            Dim Mesmo_Movimento As Boolean = value = _Ordem_Movimento
            _Ordem_Movimento = value
            If Mesmo_Movimento AndAlso Linha IsNot Nothing AndAlso Linha.Ordem <> 0 AndAlso Linha.Ordem_Movimento = value Then Exit Property
            If value = 0 OrElse Not Acha1(Function(D) D.Ordem_Movimento = value, Nothing, True) Then
                Nova_Linha()
                Linha.Ordem_Movimento = value
            End If
        End Set
    End Property

End Class

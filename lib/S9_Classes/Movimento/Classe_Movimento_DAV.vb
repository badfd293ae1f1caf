Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The DAV-OS data of a movement (table Movimento_DAV), typed before a DAV-OS is saved and written
''' with the movement.
''' </summary>
Public Class Classe_Movimento_DAV
    Inherits S9Classe_Dados(Of Movimento_DAV)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Reads the DAV-OS data of the movement, new data when it has none.</summary>
    Public Overloads Sub Pesquisar(Ordem_Movimento As Integer)
        If Ordem_Movimento = 0 OrElse Not Acha1(Function(D) D.Ordem_Movimento = Ordem_Movimento, Nothing, True) Then
            Nova_Linha()
            Linha.Ordem_Movimento = Ordem_Movimento
        End If
    End Sub

    ''' <summary>Writes the DAV-OS data of the movement given.</summary>
    Public Sub Gravar(Ordem_Movimento As Integer)
        If Linha Is Nothing Then Exit Sub
        Linha.Ordem_Movimento = Ordem_Movimento
        Gravar_Linha()
    End Sub

End Class

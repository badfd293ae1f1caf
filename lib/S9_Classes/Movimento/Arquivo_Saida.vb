Imports System.IO
Imports System.Runtime.Serialization
Imports S9_Classe_Dados

''' <summary>
''' The file of one exported exit movement (Classe_Movimento_Exporta_Saidas writes it, Classe_Movimento_Importa_Saidas
''' reads it): the movement's row, its search row (operation), its items and its payment records, as the rows of the
''' database, written by the framework's DataContractSerializer into Saida_&lt;Ordem&gt;.xml.
''' </summary>
Public Class Arquivo_Saida

    Public Property Movimento As Movimento
    Public Property Pesquisa As View_Movimento_Pesquisa
    Public Property Itens As New List(Of View_Movimento_Prod_Serv)
    Public Property Recebimentos As New List(Of Financeiro_Formas_Recebimento_Pagamento_v2)

    Private Shared ReadOnly Serializador As New DataContractSerializer(GetType(Arquivo_Saida))

    ''' <summary>The name of the movement's file in the folder.</summary>
    Public ReadOnly Property Nome_Arquivo As String
        Get
            Return "Saida_" & Movimento.Ordem & ".xml"
        End Get
    End Property

    ''' <summary>Writes the file into the folder (created when missing).</summary>
    Public Sub Gravar(Pasta As String)
        Directory.CreateDirectory(Pasta)
        Using Fluxo = File.Create(Path.Combine(Pasta, Nome_Arquivo))
            Serializador.WriteObject(Fluxo, Me)
        End Using
    End Sub

    ''' <summary>The exits of the folder's files written by Gravar, in name order.</summary>
    Public Shared Function Ler_Pasta(Pasta As String) As List(Of Arquivo_Saida)
        Dim Arquivos As New List(Of Arquivo_Saida)
        For Each Caminho In Directory.GetFiles(Pasta, "Saida_*.xml").OrderBy(Function(C) C)
            Using Fluxo = File.OpenRead(Caminho)
                Arquivos.Add(DirectCast(Serializador.ReadObject(Fluxo), Arquivo_Saida))
            End Using
        Next
        Return Arquivos
    End Function

End Class

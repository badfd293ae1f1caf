Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The file of a transfer between branches (.ts9) that the sending branch writes from its exit (Gravar) and the
''' receiving branch reads into an entry (Ler, Classe_Movimento_Entrada_Tela_Entrada.Importar_Arquivo_Transferencia):
''' the transfer's branch, number and date, and each item's product (colour, size, edition), quantity and price,
''' kept as XML.
''' </summary>
Public Class Arquivo_Transferencia

    ''' <summary>One item of the transfer.</summary>
    Public Class Item
        Public Property Ordem_Prod_Serv As Integer?
        Public Property Codigo As String
        Public Property Nome As String
        Public Property Tipo As String
        Public Property Ordem_Cor As Integer
        Public Property Ordem_Tamanho As Integer
        Public Property Ordem_Edicao As Integer
        Public Property Quantidade As Decimal
        Public Property Preco_Unitario As Decimal
    End Class

    Public Property Ordem_Filial_Origem As Integer
    Public Property Sequencia As Integer
    Public Property Data As Date?
    Public Property Itens As New List(Of Item)

    ''' <summary>The file of an exit movement: its branch, number, date and items not deleted.</summary>
    Public Shared Function De_Movimento(Movimento As S9_Classe_Dados.Movimento, Itens As IEnumerable(Of Movimento_Item)) As Arquivo_Transferencia
        Dim Arquivo As New Arquivo_Transferencia With {.Ordem_Filial_Origem = Movimento.Ordem_Filial, .Sequencia = Movimento.Sequencia, .Data = Movimento.Data}
        For Each I In Itens.Where(Function(X) Not X.Linha_Banco_Dados.Linha_Excluida)
            Dim L = I.Linha_Banco_Dados
            Arquivo.Itens.Add(New Item With {.Ordem_Prod_Serv = L.Ordem_Prod_Serv, .Codigo = L.Codigo, .Nome = L.Nome, .Tipo = L.Tipo, .Ordem_Cor = L.Ordem_Cor,
                                             .Ordem_Tamanho = L.Ordem_Tamanho, .Ordem_Edicao = L.Ordem_Edicao, .Quantidade = L.Quantidade, .Preco_Unitario = L.Preco_Unitario})
        Next
        Return Arquivo
    End Function

    ''' <summary>Writes the file.</summary>
    Public Sub Gravar(Caminho As String)
        Using Fluxo = File.Create(Caminho)
            Gravar(Fluxo)
        End Using
    End Sub

    Public Sub Gravar(Fluxo As Stream)
        Call New XmlSerializer(GetType(Arquivo_Transferencia)).Serialize(Fluxo, Me)
    End Sub

    ''' <summary>Reads a file written by Gravar.</summary>
    Public Shared Function Ler(Caminho As String) As Arquivo_Transferencia
        Using Fluxo = File.OpenRead(Caminho)
            Return Ler(Fluxo)
        End Using
    End Function

    Public Shared Function Ler(Fluxo As Stream) As Arquivo_Transferencia
        Return DirectCast(New XmlSerializer(GetType(Arquivo_Transferencia)).Deserialize(Fluxo), Arquivo_Transferencia)
    End Function

End Class

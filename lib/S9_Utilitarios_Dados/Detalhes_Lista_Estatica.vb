''' <summary>
''' A field whose choices are a fixed list (Lista_Estatica, numbered from 1) instead of the rows of a table: Valor_Salvar is the Ordem of
''' the item chosen, Valor_Chave the same and Valor_Detalhe its text (Mostrar). With no list (a date or a text typed) the
''' value typed stands alone in Valor_Salvar.
''' </summary>
Public Class Detalhes_Lista_Estatica
    Inherits Detalhes_Sub_Tabela

    Public ReadOnly Property Lista_Estatica As New List(Of Item_Lista_Estatica)

    Private _Linha_Detalhe As Item_Lista_Estatica

    Public Sub New(ParamArray Itens As String())
        MyBase.New("", "Ordem", "Mostrar", "Ordem", 0, "")
        For Each Texto In Itens
            Lista_Estatica.Add(New Item_Lista_Estatica(Lista_Estatica.Count + 1, Texto))
        Next
    End Sub

    ''' <summary>The item chosen (Nothing when none).</summary>
    Public ReadOnly Property Linha_Detalhe As Item_Lista_Estatica
        Get
            Return _Linha_Detalhe
        End Get
    End Property

    Protected Overrides Function Procurar(Campo As String, Valor As Object) As Object
        Return Lista_Estatica.FirstOrDefault(Function(I) String.Equals(Convert.ToString(Ler_Valor(I, Campo)), Convert.ToString(Valor).Trim(), StringComparison.OrdinalIgnoreCase))
    End Function

    Protected Overrides Sub Definir_Linha(Linha As Object)
        _Linha_Detalhe = TryCast(Linha, Item_Lista_Estatica)
        Avisar("Linha_Detalhe")
    End Sub

End Class

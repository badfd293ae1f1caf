''' <summary>
''' The note being checked in the XML import, as its entries: one per CFOP of its items (products, deleted ones left
''' out), each with the items of the goods, those of them with ICMS by substitution and those with an IPI situation.
''' </summary>
Public Class ES_Tabela_Nota

    ''' <summary>The items of one CFOP of the note.</summary>
    Public Class Entrada
        Public Property CFOP As String
        Public ReadOnly Property Partidas_Produto As New List(Of ES_Partidas)
        Public ReadOnly Property Partidas_ICMS_ST As New List(Of ES_Partidas)
        Public ReadOnly Property Partidas_IPI As New List(Of ES_Partidas)
    End Class

    ''' <summary>The ICMS situations (CST and CSOSN) with tax by substitution.</summary>
    Public Shared ReadOnly Situacoes_ICMS_ST As String() = {"10", "30", "60", "70", "201", "202", "203", "500"}

    Public Sub New(Controlador_Movimento As Classe_Movimento)
        For Each Grupo In Controlador_Movimento.Controlador_Itens.Lista_Produtos_Sem_Excluidos.GroupBy(Function(I) If(I.Linha_Banco_Dados.Codigo_CFOP_Prod_NF, ""))
            Dim Nova As New Entrada With {.CFOP = Grupo.Key}
            For Each Item In Grupo
                Dim Partida As New ES_Partidas(Item)
                Nova.Partidas_Produto.Add(Partida)
                If Situacoes_ICMS_ST.Contains(If(Item.Linha_Banco_Dados.ICMS_CST_CSOSN, "").Trim()) Then Nova.Partidas_ICMS_ST.Add(Partida)
                If Not String.IsNullOrWhiteSpace(Item.Linha_Banco_Dados.IPI_CST) Then Nova.Partidas_IPI.Add(Partida)
            Next
            Entradas.Add(Nova)
        Next
    End Sub

    Public ReadOnly Property Entradas As New List(Of Entrada)

End Class

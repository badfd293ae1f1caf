Imports System.Data.Entity

Partial Public Class S9DbContext

    ''' <summary>The items of the consumption bills (the consumption bills screen removes them through it).</summary>
    Public ReadOnly Property Contas_Consumo_Itens As DbSet(Of Contas_Consumo_Itens)
        Get
            Return [Set](Of Contas_Consumo_Itens)()
        End Get
    End Property

End Class

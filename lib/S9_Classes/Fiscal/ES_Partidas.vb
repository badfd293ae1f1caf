''' <summary>
''' One item of the note being checked (ES_Tabela_Nota) as its taxes are reviewed; Dados_PIS_COFINS reads and sets
''' the item's PIS/COFINS situation.
''' </summary>
Public Class ES_Partidas

    ''' <summary>The PIS/COFINS of the item.</summary>
    Public Class PIS_COFINS
        Private ReadOnly _Item As Movimento_Item

        Public Sub New(Item As Movimento_Item)
            _Item = Item
        End Sub

        ''' <summary>The item's PIS situation (the item keeps one code for the PIS and the COFINS).</summary>
        Public Property CST_PIS As PIS_COFINS_CST
            Get
                Dim Codigo = _Item.Linha_Banco_Dados.PIS_COFINS_CST
                Return If(PIS_COFINS_CST.Tabela().FirstOrDefault(Function(C) C.Codigo = Codigo), New PIS_COFINS_CST.CST_Nulo)
            End Get
            Set(value As PIS_COFINS_CST)
                _Item.Linha_Banco_Dados.PIS_COFINS_CST = If(value Is Nothing, "", value.Codigo)
            End Set
        End Property
    End Class

    Public Sub New(Item As Movimento_Item)
        Me.Item = Item
        Dados_PIS_COFINS = New PIS_COFINS(Item)
    End Sub

    Public ReadOnly Property Item As Movimento_Item

    Public ReadOnly Property Dados_PIS_COFINS As PIS_COFINS

End Class

''' <summary>
''' A tax situation (CST) of the PIS and the COFINS. The taxed operations (01 to 03, the credits 50 to 56 and 60 to
''' 67) must be calculated; the other operations (49, 98, 99) may be; 05 and 75 are taxed by substitution; the
''' rest (zero rate, exempt, not levied, suspended, without credit) have no tax.
''' </summary>
Public Class PIS_COFINS_CST

    Public Property Codigo As String = ""
    Public Property Nome As String = ""

    Public Sub New()
    End Sub

    Public Sub New(Codigo As String, Nome As String)
        Me.Codigo = Codigo
        Me.Nome = Nome
    End Sub

    ''' <summary>No situation chosen: nothing is shown.</summary>
    Public Class CST_Nulo
        Inherits PIS_COFINS_CST
    End Class

    Public ReadOnly Property Tributada As Boolean
        Get
            Dim Numero = CInt(Val(Codigo))
            Return Codigo <> "" AndAlso (Numero <= 3 OrElse (Numero >= 50 AndAlso Numero <= 56) OrElse (Numero >= 60 AndAlso Numero <= 67))
        End Get
    End Property

    Public ReadOnly Property Outras As Boolean
        Get
            Return {"49", "98", "99"}.Contains(Codigo)
        End Get
    End Property

    Public ReadOnly Property Por_Substituicao As Boolean
        Get
            Return {"05", "75"}.Contains(Codigo)
        End Get
    End Property

    ''' <summary>The table of the situations.</summary>
    Public Shared Function Tabela() As List(Of PIS_COFINS_CST)
        Dim Itens = {{"01", "Operação tributável com alíquota básica"}, {"02", "Operação tributável com alíquota diferenciada"},
                     {"03", "Operação tributável com alíquota por unidade de medida de produto"}, {"04", "Operação tributável monofásica - revenda a alíquota zero"},
                     {"05", "Operação tributável por substituição tributária"}, {"06", "Operação tributável a alíquota zero"},
                     {"07", "Operação isenta da contribuição"}, {"08", "Operação sem incidência da contribuição"}, {"09", "Operação com suspensão da contribuição"},
                     {"49", "Outras operações de saída"},
                     {"50", "Operação com direito a crédito - vinculada exclusivamente a receita tributada no mercado interno"},
                     {"51", "Operação com direito a crédito - vinculada exclusivamente a receita não tributada no mercado interno"},
                     {"52", "Operação com direito a crédito - vinculada exclusivamente a receita de exportação"},
                     {"53", "Operação com direito a crédito - vinculada a receitas tributadas e não-tributadas no mercado interno"},
                     {"54", "Operação com direito a crédito - vinculada a receitas tributadas no mercado interno e de exportação"},
                     {"55", "Operação com direito a crédito - vinculada a receitas não-tributadas no mercado interno e de exportação"},
                     {"56", "Operação com direito a crédito - vinculada a receitas tributadas e não-tributadas no mercado interno e de exportação"},
                     {"60", "Crédito presumido - aquisição vinculada exclusivamente a receita tributada no mercado interno"},
                     {"61", "Crédito presumido - aquisição vinculada exclusivamente a receita não-tributada no mercado interno"},
                     {"62", "Crédito presumido - aquisição vinculada exclusivamente a receita de exportação"},
                     {"63", "Crédito presumido - aquisição vinculada a receitas tributadas e não-tributadas no mercado interno"},
                     {"64", "Crédito presumido - aquisição vinculada a receitas tributadas no mercado interno e de exportação"},
                     {"65", "Crédito presumido - aquisição vinculada a receitas não-tributadas no mercado interno e de exportação"},
                     {"66", "Crédito presumido - aquisição vinculada a receitas tributadas e não-tributadas no mercado interno e de exportação"},
                     {"67", "Crédito presumido - outras operações"},
                     {"70", "Operação de aquisição sem direito a crédito"}, {"71", "Operação de aquisição com isenção"},
                     {"72", "Operação de aquisição com suspensão"}, {"73", "Operação de aquisição a alíquota zero"},
                     {"74", "Operação de aquisição sem incidência da contribuição"}, {"75", "Operação de aquisição por substituição tributária"},
                     {"98", "Outras operações de entrada"}, {"99", "Outras operações"}}
        Return Enumerable.Range(0, Itens.GetLength(0)).Select(Function(I) New PIS_COFINS_CST(Itens(I, 0), Itens(I, 1))).ToList()
    End Function

End Class

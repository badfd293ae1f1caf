''' <summary>
''' Declares an empty class with no members and no base type here.
''' </summary>
Class UC_Calculo_Custo_Venda


End Class

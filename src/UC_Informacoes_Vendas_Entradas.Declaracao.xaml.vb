#Region "Imports"

#End Region

Partial Public Class UC_Informacoes_Vendas_Entradas

End Class

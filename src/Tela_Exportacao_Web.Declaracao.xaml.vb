#Region "Imports"

Imports S9_Funcoes

#End Region

Partial Public Class Tela_Exportacao_Web

End Class

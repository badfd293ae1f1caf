#Region "Imports"

Imports S9_Funcoes.Dialogo

#End Region

Partial Public Class Tela_Caixas
    Implements ITela_Edicao_Local

End Class

''' <summary>
''' Declares no members, so the control has no code-behind logic of its own.
''' </summary>
Public Class UC_Saidas_Configuracoes_ProdServ_Precos



End Class

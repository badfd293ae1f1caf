''' <summary>
''' Adds nothing to UC_Movimento_Prod_Serv_Cabecalho here; all behaviour is inherited.
''' </summary>
Partial Public Class UC_Movimento_Prod_Serv_Cabecalho_OS
    Inherits UC_Movimento_Prod_Serv_Cabecalho


End Class

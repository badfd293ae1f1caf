''' <summary>
''' Output-flagged lot detail with lot search, passing its focus target and True to the base
''' constructor.
''' </summary>
Public Class UC_Detalhe_Prod_Serv_Lote_Expedicao
    Inherits ProdServLoteDetail

    Public Sub New(ByVal Retorno_Foco As Windows.Controls.Control)
        MyBase.New(Retorno_Foco, True)
        Tela_Saida = True

        Numero_Lote.Busca = True
    End Sub
End Class

''' <summary>
''' Output-flagged lot detail with lot search, handing its optional focus target to the base
''' constructor.
''' </summary>
Public Class UC_Detalhe_Prod_Serv_Lote_Ordem_Servico
    Inherits ProdServLoteDetail

    Public Sub New(Optional ByVal Retorno_Foco As Windows.Controls.Control = Nothing)
        MyBase.New(Retorno_Foco)
        Tela_Saida = True

        Numero_Lote.Busca = True
    End Sub
End Class

''' <summary>
''' Output-flagged lot detail with lot search, requiring a focus target that the base constructor
''' receives.
''' </summary>
Public Class UC_Detalhe_Prod_Serv_Lote_Transferencia_Entre_Filiais
    Inherits ProdServLoteDetail

    Public Sub New(ByVal Retorno_Foco As Windows.Controls.Control)
        MyBase.New(Retorno_Foco)
        Tela_Saida = True

        Numero_Lote.Busca = True
    End Sub
End Class

' Configures the shared lot-detail control as both an entry and an output screen with repeated
' lot-number searches. It extends the base item validation with a check of fabrication date
' against validity date.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente.Configuracao

Public Class UC_Detalhe_Prod_Serv_Lote_Devolucao_Saida
    Inherits ProdServLoteDetail
    Public Sub New(Optional ByVal Retorno_Foco As Windows.Controls.Control = Nothing)
        MyBase.New()
        Tela_Entrada = True
        Tela_Saida = True
        Numero_Lote.Busca = True
        Numero_Lote.Buscas_Seguidas = True

        _Retorno_Foco = Retorno_Foco
    End Sub

    Public Overrides Sub Valida_Item(Item As View_Movimento_Prod_Serv_Lote)
        MyBase.Valida_Item(Item)

        ' Equal dates pass; only a validity earlier than fabrication raises the error.
        If Item.Data_Validade < Item.Data_Fabricacao Then
            Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Data Fabricação", "A data de fabricação não pode ser superior a data de validade.")
        End If

    End Sub
End Class

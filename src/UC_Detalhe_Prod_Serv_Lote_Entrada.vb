' Configures the shared lot-detail control as an entry screen with lot-number search switched off.
' It keeps the base item validation, then rejects lots whose validity precedes fabrication.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente.Configuracao

Public Class UC_Detalhe_Prod_Serv_Lote_Entrada
    Inherits ProdServLoteDetail

    Public Sub New(Optional ByVal Retorno_Foco As Windows.Controls.Control = Nothing)
        MyBase.New()
        Tela_Entrada = True

        Numero_Lote.Busca = False
        Numero_Lote.Buscas_Seguidas = False

        _Retorno_Foco = Retorno_Foco
    End Sub

    Public Overrides Sub Valida_Item(Item As View_Movimento_Prod_Serv_Lote)
        MyBase.Valida_Item(Item)

        ' Runs after the base checks, so their errors surface first; equal dates are accepted.
        If Item.Data_Validade < Item.Data_Fabricacao Then
            Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Data Fabricação", "A data de fabricação não pode ser superior a data de validade.")
        End If

    End Sub
End Class

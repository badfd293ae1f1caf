Namespace Enumerador

    Public Enum Tipos_Prod_Serv
        Serie
        Servico
        Lote
        Grade
        Produto
        Edicao
        Servico_Mercadorias_Terceiros
        Simples
        _Produto
        Produto_Serie
        Composicao
        Normal
        Serv_Det_Tecnico
        Medicamento_Lote
        Veiculo
        Com_Grade
        Produto_Composto
        Produto_Com_Serie
        Produto_Com_Lote
        Servicos
        Modelo_Edicao
        Servico_s_Prestado_s
        Produto_Lote
        Prod_Serv
        Grade_Pai
        Mercadorias
        Outros
        PROD_SERV_OS
        Insumo
        SubProduto
        Roupa
        Livro
        Material
        Publicacao
        Itens_Estoque
    End Enum

End Namespace

Namespace Enumerador

    ' Codes: the letters the product screens store in Prod_Serv.Tipo (G grade, L lote, S série,
    ' E edição, V serviço). Members that name the same type under another name share its value.
    Public Enum Tipos_Prod_Serv
        <Enumerador("S", "Serie")> Serie = 0
        <Enumerador("V", "Servico")> Servico = 1
        <Enumerador("L", "Lote")> Lote = 2
        <Enumerador("G", "Grade")> Grade = 3
        Produto = 4
        <Enumerador("E", "Edicao")> Edicao = 5
        Servico_Mercadorias_Terceiros = 6
        Simples = 7
        _Produto = 8
        <Enumerador("S", "Serie")> Produto_Serie = Serie
        Composicao = 10
        Normal = 11
        Serv_Det_Tecnico = 12
        Medicamento_Lote = 13
        Veiculo = 14
        <Enumerador("G", "Grade")> Com_Grade = Grade
        <Enumerador("E", "Edicao")> Produto_Composto = Edicao
        <Enumerador("S", "Serie")> Produto_Com_Serie = Serie
        <Enumerador("L", "Lote")> Produto_Com_Lote = Lote
        <Enumerador("V", "Servico")> Servicos = Servico
        <Enumerador("E", "Edicao")> Modelo_Edicao = Edicao
        <Enumerador("V", "Servico")> Servico_s_Prestado_s = Servico
        <Enumerador("L", "Lote")> Produto_Lote = Lote
        <Enumerador("E", "Edicao")> Prod_Serv = Edicao
        <Enumerador("G", "Grade")> Grade_Pai = Grade
        Mercadorias = 25
        Outros = 26
        PROD_SERV_OS = 27
        Insumo = 28
        SubProduto = 29
        Roupa = 30
        Livro = 31
        Material = 32
        Publicacao = 33
        Itens_Estoque = 34
    End Enum

End Namespace

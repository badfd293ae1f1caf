Namespace Enumerador

    ' Codes: the letters the product screens store in Prod_Serv.Tipo (G grade, L lote, S série,
    ' E edição, V serviço). Members that name the same type under another name share its value.
    ' No member is 0, so a stored code that no member has (Ler_Item then gives 0) matches none.
    Public Enum Tipos_Prod_Serv
        <Enumerador("S", "Serie")> Serie = 1
        <Enumerador("V", "Servico")> Servico = 2
        <Enumerador("L", "Lote")> Lote = 3
        <Enumerador("G", "Grade")> Grade = 4
        Produto = 5
        <Enumerador("E", "Edicao")> Edicao = 6
        Servico_Mercadorias_Terceiros = 7
        Simples = 8
        _Produto = 9
        <Enumerador("S", "Serie")> Produto_Serie = Serie
        Composicao = 11
        Normal = 12
        Serv_Det_Tecnico = 13
        Medicamento_Lote = 14
        Veiculo = 15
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
        Mercadorias = 26
        Outros = 27
        PROD_SERV_OS = 28
        Insumo = 29
        SubProduto = 30
        Roupa = 31
        Livro = 32
        Material = 33
        Publicacao = 34
        Itens_Estoque = 35
    End Enum

End Namespace

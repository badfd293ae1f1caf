Namespace Enumerador

    ' Codes: the letters the product screens store in Prod_Serv.Tipo (N normal product, G grade,
    ' L lote, S série, E edição, V serviço). Members that name the same type under another name share its value.
    ' The kinds the register does not offer have their number as a text code, so they compare with the stored letters.
    ' No member is 0, so a stored code that no member has (Ler_Item then gives 0) matches none.
    Public Enum Tipos_Prod_Serv
        <Enumerador("S", "Serie")> Serie = 1
        <Enumerador("V", "Servico")> Servico = 2
        <Enumerador("L", "Lote")> Lote = 3
        <Enumerador("G", "Grade")> Grade = 4
        <Enumerador("N", "Normal")> Produto = 5
        <Enumerador("E", "Edicao")> Edicao = 6
        <Enumerador("7")> Servico_Mercadorias_Terceiros = 7
        <Enumerador("8")> Simples = 8
        <Enumerador("G", "Grade")> _Produto = Grade
        <Enumerador("S", "Serie")> Produto_Serie = Serie
        <Enumerador("11")> Composicao = 11
        <Enumerador("N", "Normal")> Normal = Produto
        <Enumerador("13")> Serv_Det_Tecnico = 13
        <Enumerador("14")> Medicamento_Lote = 14
        <Enumerador("15")> Veiculo = 15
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
        <Enumerador("26")> Mercadorias = 26
        <Enumerador("27")> Outros = 27
        <Enumerador("28")> PROD_SERV_OS = 28
        <Enumerador("29")> Insumo = 29
        <Enumerador("30")> SubProduto = 30
        <Enumerador("31")> Roupa = 31
        <Enumerador("32")> Livro = 32
        <Enumerador("33")> Material = 33
        <Enumerador("34")> Publicacao = 34
        <Enumerador("35")> Itens_Estoque = 35
    End Enum

End Namespace

Imports JaltaRio_Funcoes

''' <summary>
''' Which advanced product search a screen opens. The search has two layouts with their own
''' settings and permissions: consulta 1 (products: TipoConsulta1, also named Consulta_1 and
''' Produto) and consulta 2 (services: TipoConsulta2, also Consulta_2, Consulta_II and Servico).
''' The other members name the screen that opens the search, which shows it as consulta 2; their
''' text is their name.
''' </summary>
Public Enum Tipo_Busca_Avancada_Prod_Serv
    <Enumerador(1, "Consulta 1")> TipoConsulta1 = 1
    <Enumerador(1, "Consulta 1")> Consulta_1 = TipoConsulta1
    <Enumerador(1, "Consulta 1")> Produto = TipoConsulta1
    <Enumerador(2, "Consulta 2")> TipoConsulta2 = 2
    <Enumerador(2, "Consulta 2")> Consulta_2 = TipoConsulta2
    <Enumerador(2, "Consulta 2")> Consulta_II = TipoConsulta2
    <Enumerador(2, "Consulta 2")> Servico = TipoConsulta2
    Movimento = 3
    Entrada = 4
    Saida = 5
    VENDAS = 6
    Busca_Simples = 7
    Item = 8
    Prod_Modal = 9
    _Busca_Grade = 10
    Prod_Serv_Livre = 11
    Prod_Serv_ME = 12
    Filtro_Padrao = 13
    Produto_Avancada = 14
    Normal_e_Serv = 15
    Produtos = 16
    Todos = 17
    Tudo = 18
End Enum

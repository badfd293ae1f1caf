Namespace Enumerador.Movimento

    ''' <summary>
    ''' The international transport route of an import declaration (View_Movimento_Prod_Serv_DI.Via_Transporte):
    ''' the NF-e layout's codes 1 to 13.
    ''' </summary>
    Public Enum Via_Transporte
        <Enumerador("1", "Marítima")> Maritima
        <Enumerador("2", "Fluvial")> Fluvial
        <Enumerador("3", "Lacustre")> Lacustre
        <Enumerador("4", "Aérea")> Aerea
        <Enumerador("5", "Postal")> Postal
        <Enumerador("6", "Ferroviária")> Ferroviaria
        <Enumerador("7", "Rodoviária")> Rodoviaria
        <Enumerador("8", "Conduto / Rede de Transmissão")> Conduto_Rede_Transmissao
        <Enumerador("9", "Meios Próprios")> Meios_Proprios
        <Enumerador("10", "Entrada / Saída Ficta")> Entrada_Saida_Ficta
        <Enumerador("11", "Courier")> Courier
        <Enumerador("12", "Em Mãos")> Em_Maos
        <Enumerador("13", "Por Reboque")> Por_Reboque
    End Enum

End Namespace

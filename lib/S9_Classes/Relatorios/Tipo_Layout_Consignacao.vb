Imports JaltaRio_Funcoes

''' <summary>The layouts of the consignment report.</summary>
Public Enum Tipo_Layout_Consignacao
    ''' <summary>Each consignment with its products.</summary>
    <Enumerador(1, "Analítico")> Analitico = 1
    ''' <summary>One line per consignment.</summary>
    <Enumerador(2, "Sintético")> Sintetico = 2
    ''' <summary>One line per product (Corporate).</summary>
    <Enumerador(3, "Por Produto")> Por_Produto = 3
End Enum

Namespace Enumerador.Movimento

    Public Enum Tipo_Modelo_Nota
        Nota_NFCe = 65
        NFCe = 65
        SAT = 59
        Modelo_4 = 4
        Nota_Fiscal_Modelo_55_Nota_Fiscal_Eletronica = 55
        Venda_Normal = 0
        NFC_e = 65
        Nota_Assuc_Futebol = 1
        ICMS = 2
        Nota_NFe = 55
        Nota_Fiscal_Electronica_Primario = 55
        Nota_Fiscal_Consumidor_Eletronica_Primario = 65
        NFe = 55
    End Enum

End Namespace

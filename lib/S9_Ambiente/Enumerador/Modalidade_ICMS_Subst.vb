Namespace Enumerador

    ''' <summary>
    ''' How the ICMS-ST base is set (NF-e field modBCST); the values are the codes of the NF-e layout.
    ''' </summary>
    Public Enum Modalidade_ICMS_Subst
        Preco_Tabelado_Ou_Maximo_Sugerido = 0
        Lista_Negativa = 1
        Lista_Positiva = 2
        Lista_Neutra = 3
        Margem_Valor_Agregado = 4
        Pauta = 5
        Valor_Operacao = 6
    End Enum

End Namespace

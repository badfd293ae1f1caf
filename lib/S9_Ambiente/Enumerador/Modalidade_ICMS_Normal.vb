Namespace Enumerador

    ''' <summary>
    ''' How the ICMS base is set (NF-e field modBC); the values are the codes of the NF-e layout.
    ''' </summary>
    Public Enum Modalidade_ICMS_Normal
        Margem_Valor_Agregado = 0
        Pauta = 1
        Preco_Tabelado_Maximo = 2
        Valor_Operacao = 3
    End Enum

End Namespace

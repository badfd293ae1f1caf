Namespace Enumerador

    ''' <summary>
    ''' The ICMS regime a tax class applies to the operation's substitution: the average load (Carga_Media, the ST base
    ''' by margin) or the net load (Carga_Liquida, the ST base by the positive list).
    ''' </summary>
    Public Enum Situacao_Carga_Media_ICMS
        Carga_Media = 1
        Carga_Liquida = 2
    End Enum

End Namespace

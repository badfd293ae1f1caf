Namespace Enumerador

    ''' <summary>
    ''' The states (UF) of Brazil by their abbreviations, which are their codes (as the registers and the fiscal
    ''' parameters keep them), abroad ("EX"), and the fiscal printer's states in which the fiscal menu's functions run.
    ''' </summary>
    Public Enum Estados
        EMITINDO_RZ
        <Enumerador("EX")> Exterior
        EMITINDO_LX
        <Enumerador("AC")> AC
        <Enumerador("AL")> AL
        <Enumerador("AM")> AM
        <Enumerador("AP")> AP
        <Enumerador("BA")> BA
        <Enumerador("CE")> CE
        <Enumerador("DF")> DF
        <Enumerador("ES")> ES
        <Enumerador("GO")> GO
        <Enumerador("MA")> MA
        <Enumerador("MG")> MG
        <Enumerador("MS")> MS
        <Enumerador("MT")> MT
        <Enumerador("PA")> PA
        <Enumerador("PB")> PB
        <Enumerador("PE")> PE
        <Enumerador("PI")> PI
        <Enumerador("PR")> PR
        <Enumerador("RJ")> RJ
        <Enumerador("RN")> RN
        <Enumerador("RO")> RO
        <Enumerador("RR")> RR
        <Enumerador("RS")> RS
        <Enumerador("SC")> SC
        <Enumerador("SE")> SE
        <Enumerador("SP")> SP
        <Enumerador("TO")> [TO]
    End Enum

End Namespace

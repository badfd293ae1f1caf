Namespace Enumerador.Movimento.NFe

    Public Enum NFe_Tipo_Emissao
        Contigencia_FS_DA = 5
        Contingencia_OffLine = 9
        Normal = 1
        SVC_RS = 7
        SVC_AN = 6
        ContingenciaOfflineNFCe = 9
        Contingencia_FormularioSeguranca = 2
    End Enum

End Namespace

''' <summary>
''' The heading of a mass mailing an e-mail screen may hold (the NFS-e e-mail screen keeps a field of
''' this type; no screen reads or fills it).
''' </summary>
Public Class S9_Mala_Direta_Cabecalho
End Class

''' <summary>
''' Exposes one read-write auto-property holding a Tela_Funcionarios reference, which starts as
''' Nothing until assigned.
''' </summary>
Public Class UC_Funcionarios_Documentos

    Public Property Tela_Pai As Tela_Funcionarios

End Class

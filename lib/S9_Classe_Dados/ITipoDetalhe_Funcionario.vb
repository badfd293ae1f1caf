''' <summary>
''' A permission row of an employee, as the permission screens list it.
''' </summary>
Public Interface ITipoDetalhe_Funcionario

    Property Ordem_Pai As Integer
    Property Ordem_Funcionario As Integer
    Property Dono As Boolean
    Property Apelido As String
    Property Cargo As String
    Property Foto As String
    Property Data_Alteracao As Date
    Property Ordem_Funcionario_Alteracao As Integer

End Interface

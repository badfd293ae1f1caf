''' <summary>
''' A permission row of a group of employees, as the permission screens list it.
''' </summary>
Public Interface ITipoDetalhe_Grupo

    Property Ordem_Pai As Integer
    Property Ordem_Grupo As Integer
    Property Nome_Grupo As String
    Property Lista As String
    Property Data_Alteracao As Date
    Property Ordem_Funcionario_Alteracao As Integer
    Property Validacao As String

End Interface

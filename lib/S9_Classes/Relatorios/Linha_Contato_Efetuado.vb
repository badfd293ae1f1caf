''' <summary>A contact made with a customer, in the report of the history of contacts.</summary>
Public Class Linha_Contato_Efetuado

    Public Property Cliente As String
    Public Property Data As Date?
    Public Property Tipo As String
    Public Property Funcionario As String
    Public Property Falou_Com As String
    Public Property Descricao As String

End Class

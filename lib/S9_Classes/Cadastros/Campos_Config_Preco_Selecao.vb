''' <summary>
''' A field chosen for the price list print (the price tables and data columns the list prints, in the order chosen):
''' the price table it prints (Ordem_Tabela_Precos, 0 for a data column) and the name shown.
''' </summary>
Public Class Campos_Config_Preco_Selecao
    Public Property Ordem_Tabela_Precos As Integer
    Public Property Nome_Campo As String

    ''' <summary>The lists show the field by its name.</summary>
    Public Overrides Function ToString() As String
        Return Nome_Campo
    End Function
End Class

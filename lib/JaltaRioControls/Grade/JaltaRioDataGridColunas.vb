Imports System.Collections.ObjectModel
Imports System.ComponentModel

''' <summary>
''' A list of columns handed to a grid at once; it can also be written as text, "Cabecalho:Campo:Largura" items split by
''' commas, each becoming a text column.
''' </summary>
<TypeConverter(GetType(JaltaRioDataGridColunas_Conversor))>
Public Class JaltaRioDataGridColunas
    Inherits ObservableCollection(Of DataGridColumn)

    ''' <summary>The text columns a column list written as text describes.</summary>
    Public Shared Function Ler_Texto(Texto As String) As JaltaRioDataGridColunas
        Dim Colunas As New JaltaRioDataGridColunas
        For Each Coluna In JaltaRioDataGrid_Regras.Especificacao_Colunas(Texto)
            Dim Nova As New JaltaRioDataGridColuna_Texto With {.Header = Coluna(0), .Binding = New Binding(Coluna(1)), .SortMemberPath = Coluna(1)}
            If Coluna(2) <> "" Then Nova.Width = JaltaRioDataGridColumn.Ler_Largura(Coluna(2))
            Colunas.Add(Nova)
        Next
        Return Colunas
    End Function

End Class

''' <summary>
''' The columns of a grid given as a list view's grid view (JaltaRioGridViewColumn items); the grid shows each one as a
''' template column with the same header, cell template, sort member and limits of width.
''' </summary>
Public Class JaltaRioGridView
    Inherits GridView

    ''' <summary>The grid columns these view columns stand for.</summary>
    Public Function Colunas_Da_Grade() As List(Of DataGridColumn)
        Dim Colunas As New List(Of DataGridColumn)
        For Each Coluna In Columns
            Dim Nova As New JaltaRioDataGridColuna_Template With {.Header = Coluna.Header, .CellTemplate = Coluna.CellTemplate,
                                                                  .CellTemplateSelector = Coluna.CellTemplateSelector, .HeaderTemplate = Coluna.HeaderTemplate}
            If Coluna.DisplayMemberBinding IsNot Nothing Then Nova.Binding = Coluna.DisplayMemberBinding
            If Not Double.IsNaN(Coluna.Width) Then Nova.Width = Coluna.Width
            Dim Propria = TryCast(Coluna, JaltaRioGridViewColumn)
            If Propria IsNot Nothing Then
                If Not String.IsNullOrEmpty(Propria.SortMemberPath) Then Nova.SortMemberPath = Propria.SortMemberPath
                If Propria.Width_Min > 0 Then Nova.MinWidth = Propria.Width_Min
                If Propria.Width_Max > 0 Then Nova.MaxWidth = Propria.Width_Max
            End If
            Colunas.Add(Nova)
        Next
        Return Colunas
    End Function

End Class

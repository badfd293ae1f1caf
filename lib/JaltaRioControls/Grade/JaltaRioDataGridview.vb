Imports System.Collections.ObjectModel

''' <summary>A set of columns a grid can show (its view) or offer in its header menu.</summary>
Public Class JaltaRioDataGridview
    Inherits ObservableCollection(Of DataGridColumn)

End Class

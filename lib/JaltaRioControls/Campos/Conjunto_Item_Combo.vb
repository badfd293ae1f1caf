Imports System.Collections.ObjectModel

''' <summary>
''' Grupo de Item_Combo escrito dentro de um JaltaRioComboBox no XAML; a lista troca o grupo pelos
''' itens dele.
''' </summary>
Public Class Conjunto_Item_Combo
    Inherits ObservableCollection(Of Item_Combo)
End Class

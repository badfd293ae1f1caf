' Tells a WPF multi-binding whether the first bound value is the last entry of the ItemCollection
' passed as the second value.
Imports System.Globalization
Imports System.Windows.Controls
Imports System.Windows.Data
Public Class Converter_Ultimo_Lista
  Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Dim eitem = values(0)
        Dim collection = DirectCast(values(1), ItemCollection)
        ' An item that is not found gives -1, which equals Count - 1 when the collection is empty,
        ' so that case returns True.
        Return collection.IndexOf(eitem) = collection.Count - 1
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

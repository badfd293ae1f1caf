Imports System.Collections
Imports System.Globalization
Imports System.Windows.Data
Imports S9_Classe_Dados

Public Class Converter_Adiciona_Branco_Lista    
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim mLista = New ArrayList(DirectCast(value, IList))
        ' The blank entry is inserted into a copy, so the bound list itself is never changed.
        mLista.Insert(0, New FuncionariosBase)
        Return mLista
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

Imports System.Globalization
Imports System.Windows.Data
Imports S9_Classe_Dados

Public Class Converter_Adiciona_Branco_Lista    
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim mLista = DirectCast(value, IList)
        ' This inserts into the bound list itself, so each evaluation adds another blank entry; a
        ' read-only or fixed-size list throws.
        mLista.Insert(0, New FuncionariosBase)
        Return mLista
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

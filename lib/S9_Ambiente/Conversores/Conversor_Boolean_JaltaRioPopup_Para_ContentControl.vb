Imports System.Globalization
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace Global.S9_Classes.Conversores

    ''' <summary>
    ''' The content of a help button from whether its help popup is shown: a closing mark while it
    ''' is shown, a question mark otherwise.
    ''' </summary>
    Public Class Conversor_Boolean_JaltaRioPopup_Para_ContentControl
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Dim Mostrando As Boolean = TypeOf value Is Boolean AndAlso CBool(value)
            Return New ContentControl With {.Content = If(Mostrando, "X", "?")}
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return Binding.DoNothing
        End Function

    End Class

End Namespace

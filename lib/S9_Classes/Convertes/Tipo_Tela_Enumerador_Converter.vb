Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Markup

Namespace Convertes

    ''' <summary>
    ''' Whether the fields of a screen may be edited, from how the screen is open (Tipo_Tela_Enumerador): only a
    ''' screen open for change (Alteracao) enables them. Used in markup as {conv:Tipo_Tela_Enumerador_Converter}.
    ''' </summary>
    Public Class Tipo_Tela_Enumerador_Converter
        Inherits MarkupExtension
        Implements IValueConverter

        Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
            Return Me
        End Function

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Return TypeOf value Is Tipo_Tela_Enumerador AndAlso DirectCast(value, Tipo_Tela_Enumerador) = Tipo_Tela_Enumerador.Alteracao
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Return If(TypeOf value Is Boolean AndAlso CBool(value), Tipo_Tela_Enumerador.Alteracao, Tipo_Tela_Enumerador.Consulta)
        End Function

    End Class

End Namespace

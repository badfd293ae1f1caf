Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Markup

''' <summary>
''' One option of a group of options kept in a field as a code (an operation's moment of effecting its stock ...):
''' the option, given as the parameter (a member of the enumerator whose code the field keeps, or the code itself),
''' is checked while the field holds its code, and checking it writes that code to the field, in the field's type.
''' Unchecking writes nothing: the option checked in its place writes its own code.
''' </summary>
Public Class Converte_Codigo_Opcao
    Inherits MarkupExtension
    Implements IValueConverter

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return Mesmo_Codigo(value, Codigo_Opcao(parameter))
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If Not (TypeOf value Is Boolean AndAlso CBool(value)) Then Return Binding.DoNothing
        Dim Codigo = Codigo_Opcao(parameter)
        Dim Tipo = If(Nullable.GetUnderlyingType(targetType), targetType)
        If Codigo Is Nothing OrElse Tipo Is Nothing OrElse Tipo Is GetType(Object) Then Return Codigo
        Return System.Convert.ChangeType(Codigo, Tipo, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The code of the option: the code of an enumerator's member (Ler_Codigo), else the parameter as given.</summary>
    Private Shared Function Codigo_Opcao(Opcao As Object) As Object
        If TypeOf Opcao Is [Enum] Then Return JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(DirectCast(Opcao, [Enum]))
        Return Opcao
    End Function

    ''' <summary>Whether the field holds the code: as numbers when both are numbers (0 and 0.00 alike), else as text.</summary>
    Private Shared Function Mesmo_Codigo(Valor As Object, Codigo As Object) As Boolean
        If Valor Is Nothing OrElse Codigo Is Nothing Then Return False
        Dim Numero_Valor, Numero_Codigo As Decimal
        If Decimal.TryParse(System.Convert.ToString(Valor, CultureInfo.InvariantCulture), NumberStyles.Number, CultureInfo.InvariantCulture, Numero_Valor) AndAlso
           Decimal.TryParse(System.Convert.ToString(Codigo, CultureInfo.InvariantCulture), NumberStyles.Number, CultureInfo.InvariantCulture, Numero_Codigo) Then
            Return Numero_Valor = Numero_Codigo
        End If
        Return String.Equals(System.Convert.ToString(Valor, CultureInfo.InvariantCulture).Trim(), System.Convert.ToString(Codigo, CultureInfo.InvariantCulture).Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

End Class

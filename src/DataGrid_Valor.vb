Imports System.Collections.Specialized
Imports System.Globalization

''' <summary>
''' The share, in per cent, of a row's value in the total of the rows of its grid (the "%" column of the card batch's
''' list, MinhaListaV2View): the values are the row and the grid's rows; the parameter names the value's property.
''' </summary>
Public Class DataGrid_Valor
    Implements IMultiValueConverter

    ''' <summary>The rows and property whose total (_Total) was summed, once for all their rows; a change of the rows clears them.</summary>
    Private _Linhas As IEnumerable
    Private _Propriedade As String
    Private _Total As Decimal

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Dim Linhas = TryCast(values(1), IEnumerable)
        Dim Propriedade = CStr(parameter)
        Dim Tem_Valor = Function(Linha As Object) Linha IsNot Nothing AndAlso Linha.GetType().GetProperty(Propriedade) IsNot Nothing
        If Linhas Is Nothing OrElse Not Tem_Valor(values(0)) Then Return ""
        Dim Valor = Function(Linha As Object) CDec(If(Linha.GetType().GetProperty(Propriedade).GetValue(Linha), 0D))
        If Linhas IsNot _Linhas OrElse Propriedade <> _Propriedade Then
            Linhas_Mudaram(Nothing, Nothing)
            _Total = Linhas.Cast(Of Object)().Where(Tem_Valor).Sum(Valor)
            _Linhas = Linhas
            _Propriedade = Propriedade
            Dim Avisa = TryCast(Linhas, INotifyCollectionChanged)
            If Avisa IsNot Nothing Then AddHandler Avisa.CollectionChanged, AddressOf Linhas_Mudaram
        End If
        If _Total = 0D Then Return ""
        Return (Valor(values(0)) * 100D / _Total).ToString("N2", culture) & "%"
    End Function

    ''' <summary>Rows added or removed: the total is summed again for the next row shown.</summary>
    Private Sub Linhas_Mudaram(sender As Object, e As NotifyCollectionChangedEventArgs)
        Dim Avisa = TryCast(_Linhas, INotifyCollectionChanged)
        If Avisa IsNot Nothing Then RemoveHandler Avisa.CollectionChanged, AddressOf Linhas_Mudaram
        _Linhas = Nothing
    End Sub

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Return Nothing
    End Function

End Class

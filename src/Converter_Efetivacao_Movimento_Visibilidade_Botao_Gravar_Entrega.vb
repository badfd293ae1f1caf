' Shows a control only when the first two bound flags are both true, or the last two are both
' true, and collapses it in every other case, including a missing or short values array.
Imports System.Windows
Imports System.Windows.Data
Imports System.Globalization

Public Class Converter_Efetivacao_Movimento_Visibilidade_Botao_Gravar_Entrega
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        If values Is Nothing OrElse values.Length < 4 Then Return Visibility.Collapsed
        ' A value counts as true only when it is a Boolean holding True, so Nothing, unset binding
        ' values or other types become False; for example (True, True, False, False) gives
        ' Visible, while (True, False, True, False) gives Collapsed.
        Dim Exibir_Botao As Boolean,
            Tela_Nota_Fiscal_Aberta As Boolean = CType(If(TypeOf values(0) Is Boolean AndAlso CBool(values(0)), 1, 0), Boolean),
            Tela_Faturas_Aberta As Boolean = CType(If(TypeOf values(1) Is Boolean AndAlso CBool(values(1)), 1, 0), Boolean),
            Tela_Lote_Aberta As Boolean = CType(If(TypeOf values(2) Is Boolean AndAlso CBool(values(2)), 1, 0), Boolean),
            Tela_Volumes_Aberta As Boolean = CType(If(TypeOf values(3) Is Boolean AndAlso CBool(values(3)), 1, 0), Boolean)

        If ((Tela_Nota_Fiscal_Aberta AndAlso Tela_Faturas_Aberta) OrElse (Tela_Volumes_Aberta AndAlso Tela_Lote_Aberta)) Then
            Exibir_Botao = True
        End If

        If Exibir_Botao Then
            Return Visibility.Visible
        End If

        Return Visibility.Collapsed
    End Function

    ''' <summary>
    ''' Returns Nothing, so this converter only works from the bound sources to the target.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetTypes() As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

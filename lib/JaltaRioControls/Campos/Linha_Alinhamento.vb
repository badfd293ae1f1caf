''' <summary>
''' Linha de campos alinhados lado a lado: cada campo recebe o Espacamento como margem, para que
''' os campos da linha fiquem igualmente afastados.
''' </summary>
Public Class Linha_Alinhamento
    Inherits StackPanel

    Public Shared ReadOnly EspacamentoProperty As DependencyProperty = DependencyProperty.Register("Espacamento", GetType(Thickness), GetType(Linha_Alinhamento), New FrameworkPropertyMetadata(New Thickness(0), AddressOf Espacamento_Mudou))

    Public Sub New()
        Orientation = Orientation.Horizontal
    End Sub

    ''' <summary>Margem dada a cada campo da linha.</summary>
    Public Property Espacamento As Thickness
        Get
            Return CType(GetValue(EspacamentoProperty), Thickness)
        End Get
        Set(value As Thickness)
            SetValue(EspacamentoProperty, value)
        End Set
    End Property

    Private Shared Sub Espacamento_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Linha = CType(d, Linha_Alinhamento)
        For Each Campo In Linha.Children.OfType(Of FrameworkElement)()
            Campo.Margin = Linha.Espacamento
        Next
    End Sub

    Protected Overrides Sub OnVisualChildrenChanged(visualAdded As DependencyObject, visualRemoved As DependencyObject)
        MyBase.OnVisualChildrenChanged(visualAdded, visualRemoved)
        Dim Campo = TryCast(visualAdded, FrameworkElement)
        If Campo IsNot Nothing Then Campo.Margin = Espacamento
    End Sub

End Class

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports JaltaRioControls

Partial Public Module Funcoes

    ' Registered on first use (kept as Object so that the text and number helpers of this module load without WPF).
    Private _Propriedade_BindingProperty As Object

    ''' <summary>
    ''' The member of the data context a field or grid column shows, named in the markup: a grid column shows it, a list
    ''' chooses it (SelectedValue), a numeric box holds it (Valor) and a text box its text.
    ''' </summary>
    Public ReadOnly Property Propriedade_BindingProperty As DependencyProperty
        Get
            If _Propriedade_BindingProperty Is Nothing Then
                _Propriedade_BindingProperty = DependencyProperty.RegisterAttached("Propriedade_Binding", GetType(String), GetType(Funcoes),
                                                                                    New PropertyMetadata(Nothing, AddressOf Propriedade_Binding_Alterada))
            End If
            Return DirectCast(_Propriedade_BindingProperty, DependencyProperty)
        End Get
    End Property

    Public Function GetPropriedade_Binding(Elemento As DependencyObject) As String
        Return CStr(Elemento.GetValue(Propriedade_BindingProperty))
    End Function

    Public Sub SetPropriedade_Binding(Elemento As DependencyObject, Valor As String)
        Elemento.SetValue(Propriedade_BindingProperty, Valor)
    End Sub

    Private Sub Propriedade_Binding_Alterada(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Caminho = CStr(e.NewValue)
        If String.IsNullOrEmpty(Caminho) Then Exit Sub
        If TypeOf d Is DataGridBoundColumn Then
            DirectCast(d, DataGridBoundColumn).Binding = New Binding(Caminho) With {.Mode = BindingMode.OneWay}
        ElseIf TypeOf d Is Selector Then
            BindingOperations.SetBinding(d, Selector.SelectedValueProperty, New Binding(Caminho))
        ElseIf TypeOf d Is JaltaRioTextBoxNumerico Then
            BindingOperations.SetBinding(d, JaltaRioTextBoxNumerico.ValorProperty, New Binding(Caminho))
        ElseIf TypeOf d Is TextBox Then
            BindingOperations.SetBinding(d, TextBox.TextProperty, New Binding(Caminho))
        End If
    End Sub

End Module

Imports System.Collections.Specialized
Imports System.Windows.Media.Animation

''' <summary>
''' A tab control whose pages are whole screens: each page's screen slides in from the side when its page is chosen,
''' moved by its own TranslateTransform (Transforms, one per page, in the pages' order), which comes to rest at Margem
''' (the space the screens keep from the sides).
''' </summary>
Public Class JaltaRioTabControl_Telas_Ajustadas
    Inherits TabControl

    Public Shared ReadOnly MargemProperty As DependencyProperty = DependencyProperty.Register("Margem", GetType(Double), GetType(JaltaRioTabControl_Telas_Ajustadas), New PropertyMetadata(0.0))

    Public Property Margem As Double
        Get
            Return CDbl(GetValue(MargemProperty))
        End Get
        Set(value As Double)
            SetValue(MargemProperty, value)
        End Set
    End Property

    ''' <summary>The transform of each page's screen, in the pages' order.</summary>
    Public ReadOnly Property Transforms As New List(Of TranslateTransform)

    Protected Overrides Sub OnItemsChanged(e As NotifyCollectionChangedEventArgs)
        MyBase.OnItemsChanged(e)
        Transforms.Clear()
        For Each Item In Items
            Transforms.Add(New TranslateTransform(Margem, 0))
        Next
    End Sub

    Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
        MyBase.OnSelectionChanged(e)
        If SelectedIndex < 0 OrElse SelectedIndex >= Transforms.Count Then Exit Sub
        Dim Pagina = TryCast(SelectedItem, TabItem)
        Dim Tela = TryCast(If(Pagina Is Nothing, SelectedItem, Pagina.Content), UIElement)
        If Tela IsNot Nothing Then Tela.RenderTransform = Transforms(SelectedIndex)
        If ActualWidth = 0 Then Exit Sub
        Transforms(SelectedIndex).BeginAnimation(TranslateTransform.XProperty, New DoubleAnimation(ActualWidth, Margem, TimeSpan.FromMilliseconds(300)))
    End Sub

End Class

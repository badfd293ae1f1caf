''' <summary>One running task of a JaltaRioBarra_Progresso: its text and an indeterminate bar.</summary>
Public Class JaltaRioProgressoItem
    Inherits ContentControl

    Private ReadOnly _Barra As JaltaRioBarra_Progresso
    Private ReadOnly _Texto As TextBlock
    Private _Cancelado As Boolean

    Public Sub New(Barra As JaltaRioBarra_Progresso, Texto As String)
        _Barra = Barra
        _Texto = New TextBlock With {.Text = Texto, .Margin = New Thickness(0, 0, 6, 0), .VerticalAlignment = VerticalAlignment.Center}
        Dim Painel As New StackPanel With {.Orientation = Orientation.Horizontal, .Margin = New Thickness(2)}
        Painel.Children.Add(_Texto)
        Painel.Children.Add(New ProgressBar With {.IsIndeterminate = True, .Width = 80, .Height = 8, .VerticalAlignment = VerticalAlignment.Center})
        Content = Painel
    End Sub

    Public ReadOnly Property Texto As String
        Get
            Return _Texto.Text
        End Get
    End Property

    ''' <summary>True when the task ended without finishing its work.</summary>
    Public Property Cancelado As Boolean
        Get
            Return _Cancelado
        End Get
        Set(value As Boolean)
            _Cancelado = value
        End Set
    End Property

    ''' <summary>Takes the task out of its list.</summary>
    Public Sub Remover()
        _Barra.Remover_Item(Me)
    End Sub

End Class

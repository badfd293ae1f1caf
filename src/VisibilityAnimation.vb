Imports System.Windows.Media.Animation

''' <summary>
''' Animates a Visibility property: the value stays as it was until the animation's Duration has
''' run, then becomes To (so a panel can fade out first and collapse at the end).
''' </summary>
Public Class VisibilityAnimation
    Inherits AnimationTimeline

    Public Shared ReadOnly ToProperty As DependencyProperty = DependencyProperty.Register("To", GetType(Visibility?), GetType(VisibilityAnimation))

    Public Property [To] As Visibility?
        Get
            Return CType(GetValue(ToProperty), Visibility?)
        End Get
        Set(value As Visibility?)
            SetValue(ToProperty, value)
        End Set
    End Property

    Public Overrides ReadOnly Property TargetPropertyType As Type
        Get
            Return GetType(Visibility)
        End Get
    End Property

    Public Overrides Function GetCurrentValue(defaultOriginValue As Object, defaultDestinationValue As Object, animationClock As AnimationClock) As Object
        If [To].HasValue AndAlso animationClock.CurrentProgress.HasValue AndAlso animationClock.CurrentProgress.Value >= 1 Then Return [To].Value
        Return defaultOriginValue
    End Function

    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New VisibilityAnimation
    End Function

End Class

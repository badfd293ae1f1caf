Namespace Global.SoftUI

    ''' <summary>
    ''' Rótulo de texto com tamanho de fonte escolhido por nome (EstiloSSLabel: Pequena, Media, Grande).
    ''' </summary>
    Public Class SSLabel
        Inherits TextBlock

        Public Shared ReadOnly EstiloSSLabelProperty As DependencyProperty =
            DependencyProperty.Register("EstiloSSLabel", GetType(String), GetType(SSLabel),
                                        New PropertyMetadata("Media", AddressOf Alterou_Estilo))

        Public Property EstiloSSLabel As String
            Get
                Return CStr(GetValue(EstiloSSLabelProperty))
            End Get
            Set(value As String)
                SetValue(EstiloSSLabelProperty, value)
            End Set
        End Property

        Public Sub New()
            Aplicar_Estilo()
        End Sub

        Private Shared Sub Alterou_Estilo(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            DirectCast(d, SSLabel).Aplicar_Estilo()
        End Sub

        Private Sub Aplicar_Estilo()
            Select Case If(EstiloSSLabel, "").ToLowerInvariant()
                Case "pequena", "pequeno"
                    FontSize = 10
                Case "grande"
                    FontSize = 16
                    FontWeight = FontWeights.SemiBold
                Case Else
                    FontSize = 12
            End Select
        End Sub

    End Class

End Namespace

Imports System.Globalization

''' <summary>
''' The layout the screens follow: their FlowDirection is the one of the language the program runs in (right to
''' left for a right-to-left language, left to right otherwise).
''' </summary>
Public Class Configuracao_Layout

    Public Shared ReadOnly Property Instancia As New Configuracao_Layout

    Public ReadOnly Property FlowDirection As FlowDirection
        Get
            If CultureInfo.CurrentUICulture.TextInfo.IsRightToLeft Then Return FlowDirection.RightToLeft
            Return FlowDirection.LeftToRight
        End Get
    End Property

End Class

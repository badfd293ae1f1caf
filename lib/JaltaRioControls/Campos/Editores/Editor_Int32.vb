Namespace Editores

    ''' <summary>
    ''' Tipo de edição de número inteiro para o Tipo de um JaltaRioTextBox: só algarismos, com ou sem
    ''' separador de milhar, e um mínimo de algarismos (completado com zeros à esquerda).
    ''' </summary>
    Public Class Editor_Int32
        Inherits DependencyObject

        Public Shared ReadOnly SeparadorMilharProperty As DependencyProperty = DependencyProperty.Register("SeparadorMilhar", GetType(Boolean), GetType(Editor_Int32), New PropertyMetadata(True))
        Public Shared ReadOnly Tamanho_MinimoProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Minimo", GetType(Integer), GetType(Editor_Int32), New PropertyMetadata(0))

        Public Property SeparadorMilhar As Boolean
            Get
                Return CBool(GetValue(SeparadorMilharProperty))
            End Get
            Set(value As Boolean)
                SetValue(SeparadorMilharProperty, value)
            End Set
        End Property

        Public Property Tamanho_Minimo As Integer
            Get
                Return CInt(GetValue(Tamanho_MinimoProperty))
            End Get
            Set(value As Integer)
                SetValue(Tamanho_MinimoProperty, value)
            End Set
        End Property

        ''' <summary>O texto do número como o editor o mostra.</summary>
        Public Function Formatar(Texto As String) As String
            Dim Algarismos As String = New String(If(Texto, "").Where(Function(c) Char.IsDigit(c)).ToArray())
            If Algarismos = "" Then Return ""
            Dim Numero As Long
            If Not Long.TryParse(Algarismos, Numero) Then Return Algarismos
            Dim Saida As String = If(SeparadorMilhar, Numero.ToString("N0"), Numero.ToString())
            If Tamanho_Minimo > 0 AndAlso Not SeparadorMilhar Then Saida = Saida.PadLeft(Tamanho_Minimo, "0"c)
            Return Saida
        End Function

    End Class

End Namespace

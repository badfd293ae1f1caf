''' <summary>
''' A column of numbers, aligned right: Casas_Decimais places with the thousands separator, whole numbers
''' (EscolherFormatacao "Inteiro..."), the column's own mask ("N3"), a percentage or money sign.
''' </summary>
Public Class JaltaRioDataGridColuna_Numerica
    Inherits JaltaRioDataGridColumn

    Public Shared ReadOnly Casas_DecimaisProperty As DependencyProperty = DependencyProperty.Register("Casas_Decimais", GetType(Integer), GetType(JaltaRioDataGridColuna_Numerica), New PropertyMetadata(2))

    Public Property Casas_Decimais As Integer
        Get
            Return CType(GetValue(Casas_DecimaisProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Casas_DecimaisProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EscolherFormatacaoProperty As DependencyProperty = DependencyProperty.Register("EscolherFormatacao", GetType(String), GetType(JaltaRioDataGridColuna_Numerica))

    Public Property EscolherFormatacao As String
        Get
            Return CType(GetValue(EscolherFormatacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(EscolherFormatacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SeparadorMilharProperty As DependencyProperty = DependencyProperty.Register("SeparadorMilhar", GetType(Boolean), GetType(JaltaRioDataGridColuna_Numerica), New PropertyMetadata(True))

    Public Property SeparadorMilhar As Boolean
        Get
            Return CType(GetValue(SeparadorMilharProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(SeparadorMilharProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_Separador_MilharProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Separador_Milhar", GetType(Boolean), GetType(JaltaRioDataGridColuna_Numerica), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property Mostrar_Separador_Milhar As Boolean
        Get
            Return CType(GetValue(Mostrar_Separador_MilharProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_Separador_MilharProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PercentualProperty As DependencyProperty = DependencyProperty.Register("Percentual", GetType(Boolean), GetType(JaltaRioDataGridColuna_Numerica))

    Public Property Percentual As Boolean
        Get
            Return CType(GetValue(PercentualProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(PercentualProperty, value)
        End Set
    End Property


    Private Shared Sub Propriedade_Alterada(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, JaltaRioDataGridColuna_Numerica).SeparadorMilhar = CBool(e.NewValue)
    End Sub

    Public Overrides Function Formato() As String
        Dim Proprio = MyBase.Formato()
        If Not String.IsNullOrEmpty(Proprio) Then Return Proprio

        Dim Casas As Integer = Casas_Decimais
        If If(EscolherFormatacao, "").StartsWith("Inteiro", StringComparison.OrdinalIgnoreCase) Then Casas = 0
        If Mostrar_Sigla Then Return "C" & Casas
        Dim Numero = If(SeparadorMilhar, "N", "F") & Casas
        If Percentual Then Return "{0:" & Numero & "} %"
        Return Numero
    End Function

    Protected Overrides Function Alinhamento_Texto() As TextAlignment
        If Not String.IsNullOrEmpty(Justificar_Texto) Then Return MyBase.Alinhamento_Texto()
        Return TextAlignment.Right
    End Function

End Class

''' <summary>A column of dates with their time ("Data_Completa" shows the seconds too).</summary>
Public Class JaltaRioDataGridColuna_DataHora
    Inherits JaltaRioDataGridColumn

    Public Shared ReadOnly FormatoHoraProperty As DependencyProperty = DependencyProperty.Register("FormatoHora", GetType(String), GetType(JaltaRioDataGridColuna_DataHora))

    Public Property FormatoHora As String
        Get
            Return CType(GetValue(FormatoHoraProperty), String)
        End Get
        Set(value As String)
            SetValue(FormatoHoraProperty, value)
        End Set
    End Property


    Public Overrides Function Formato() As String
        Dim Proprio = MyBase.Formato()
        If Not String.IsNullOrEmpty(Proprio) Then Return Proprio
        Select Case FormatoHora
            Case "Data_Completa" : Return "dd/MM/yyyy HH:mm:ss"
            Case "Hora" : Return "HH:mm"
        End Select
        Return Formato_Padrao()
    End Function

    Protected Overridable Function Formato_Padrao() As String
        Return "dd/MM/yyyy HH:mm"
    End Function

End Class

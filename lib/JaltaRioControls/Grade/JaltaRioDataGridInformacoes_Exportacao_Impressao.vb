''' <summary>
''' What a column gives the export and the print when it differs from the screen: the header (Cabecalho), the member
''' of the row exported (Propriedade_Exportacao) and the width in print (Width, in characters).
''' </summary>
Public Class JaltaRioDataGridInformacoes_Exportacao_Impressao

    Public Shared ReadOnly CabecalhoProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("Cabecalho", GetType(String), GetType(JaltaRioDataGridInformacoes_Exportacao_Impressao))

    Public Shared ReadOnly Propriedade_ExportacaoProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("Propriedade_Exportacao", GetType(String), GetType(JaltaRioDataGridInformacoes_Exportacao_Impressao))

    Public Shared ReadOnly WidthProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("Width", GetType(Double), GetType(JaltaRioDataGridInformacoes_Exportacao_Impressao), New PropertyMetadata(Double.NaN))

    Public Shared Function GetCabecalho(Coluna As DependencyObject) As String
        Return CStr(Coluna.GetValue(CabecalhoProperty))
    End Function

    Public Shared Sub SetCabecalho(Coluna As DependencyObject, Valor As String)
        Coluna.SetValue(CabecalhoProperty, Valor)
    End Sub

    Public Shared Function GetPropriedade_Exportacao(Coluna As DependencyObject) As String
        Return CStr(Coluna.GetValue(Propriedade_ExportacaoProperty))
    End Function

    Public Shared Sub SetPropriedade_Exportacao(Coluna As DependencyObject, Valor As String)
        Coluna.SetValue(Propriedade_ExportacaoProperty, Valor)
    End Sub

    Public Shared Function GetWidth(Coluna As DependencyObject) As Double
        Return CDbl(Coluna.GetValue(WidthProperty))
    End Function

    Public Shared Sub SetWidth(Coluna As DependencyObject, Valor As Double)
        Coluna.SetValue(WidthProperty, Valor)
    End Sub

End Class

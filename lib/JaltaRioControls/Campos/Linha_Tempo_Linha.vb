Public Class Linha_Tempo_Linha
    Inherits ContentControl

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly JaltaRio_Linha_Tempo_VisibilidadeProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_Linha_Tempo_Visibilidade", GetType(String), GetType(Linha_Tempo_Linha))
    Public Property JaltaRio_Linha_Tempo_Visibilidade As String
        Get
            Return CType(GetValue(JaltaRio_Linha_Tempo_VisibilidadeProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRio_Linha_Tempo_VisibilidadeProperty, value)
        End Set
    End Property
    #End Region

End Class

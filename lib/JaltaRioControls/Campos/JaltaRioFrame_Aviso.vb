Public Class JaltaRioFrame_Aviso
    Inherits ContentControl

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly Mensagem_ErroProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Erro", GetType(String), GetType(JaltaRioFrame_Aviso))
    Public Property Mensagem_Erro As String
        Get
            Return CType(GetValue(Mensagem_ErroProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_ErroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mensagem_AtencaoProperty As DependencyProperty = DependencyProperty.Register("Mensagem_Atencao", GetType(String), GetType(JaltaRioFrame_Aviso))
    Public Property Mensagem_Atencao As String
        Get
            Return CType(GetValue(Mensagem_AtencaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Mensagem_AtencaoProperty, value)
        End Set
    End Property
    #End Region

End Class

''' <summary>
''' Liga o nome de um campo nas mensagens de validação (Campo, o Nome_Campo das exceções de campo) ao
''' controle da tela que o mostra (Campo_Lock, o x:Name dele), para JaltaRioButton_Gravar marcar e
''' focar o campo quando a gravação falha por ele.
''' </summary>
Public Class Mensagens_Validacao
    Inherits DependencyObject

    Public Shared ReadOnly CampoProperty As DependencyProperty = DependencyProperty.Register("Campo", GetType(String), GetType(Mensagens_Validacao))
    Public Shared ReadOnly Campo_LockProperty As DependencyProperty = DependencyProperty.Register("Campo_Lock", GetType(String), GetType(Mensagens_Validacao))

    Public Property Campo As String
        Get
            Return CStr(GetValue(CampoProperty))
        End Get
        Set(value As String)
            SetValue(CampoProperty, value)
        End Set
    End Property

    Public Property Campo_Lock As String
        Get
            Return CStr(GetValue(Campo_LockProperty))
        End Get
        Set(value As String)
            SetValue(Campo_LockProperty, value)
        End Set
    End Property

End Class

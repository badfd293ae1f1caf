''' <summary>
''' Guarda, enquanto o programa roda, o valor de uma propriedade (Propriedade) de um controle
''' (Controle), para a tela repor o último valor usado quando abre de novo.
''' </summary>
Public Class Salva_Propriedade_Controle
    Inherits DependencyObject

    Private Shared ReadOnly Valores As New Dictionary(Of String, Object)

    Public Shared ReadOnly ControleProperty As DependencyProperty = DependencyProperty.Register("Controle", GetType(FrameworkElement), GetType(Salva_Propriedade_Controle))
    Public Shared ReadOnly PropriedadeProperty As DependencyProperty = DependencyProperty.Register("Propriedade", GetType(String), GetType(Salva_Propriedade_Controle))

    Public Property Controle As FrameworkElement
        Get
            Return CType(GetValue(ControleProperty), FrameworkElement)
        End Get
        Set(value As FrameworkElement)
            SetValue(ControleProperty, value)
        End Set
    End Property

    Public Property Propriedade As String
        Get
            Return CStr(GetValue(PropriedadeProperty))
        End Get
        Set(value As String)
            SetValue(PropriedadeProperty, value)
        End Set
    End Property

    Private Function Chave() As String
        Dim Raiz As DependencyObject = Controle
        While LogicalTreeHelper.GetParent(Raiz) IsNot Nothing
            Raiz = LogicalTreeHelper.GetParent(Raiz)
        End While
        Return Raiz.GetType().FullName & "." & Controle.Name & "." & Propriedade
    End Function

    ''' <summary>Guarda o valor atual da propriedade do controle.</summary>
    Public Sub Salvar()
        If Controle Is Nothing OrElse String.IsNullOrEmpty(Propriedade) Then Return
        Dim Info = Controle.GetType().GetProperty(Propriedade)
        If Info IsNot Nothing Then Valores(Chave()) = Info.GetValue(Controle, Nothing)
    End Sub

    ''' <summary>Repõe no controle o último valor guardado, se houver.</summary>
    Public Sub Restaurar()
        If Controle Is Nothing OrElse String.IsNullOrEmpty(Propriedade) Then Return
        Dim Valor As Object = Nothing
        Dim Info = Controle.GetType().GetProperty(Propriedade)
        If Info IsNot Nothing AndAlso Info.CanWrite AndAlso Valores.TryGetValue(Chave(), Valor) Then Info.SetValue(Controle, Valor, Nothing)
    End Sub

End Class

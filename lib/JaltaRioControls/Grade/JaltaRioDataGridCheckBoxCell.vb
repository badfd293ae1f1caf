''' <summary>
''' A check box inside a grid cell that needs the right to change the data: A_Alterar names that right and Acessar_Tela
''' the screen it belongs to; JaltaRioDataGridCheckBoxCell.Permissao decides whether the user holds it.
''' </summary>
Public Class JaltaRioDataGridCheckBoxCell
    Inherits CheckBox

    Public Shared ReadOnly A_AlterarProperty As DependencyProperty = DependencyProperty.Register("A_Alterar", GetType(String), GetType(JaltaRioDataGridCheckBoxCell))

    Public Property A_Alterar As String
        Get
            Return CType(GetValue(A_AlterarProperty), String)
        End Get
        Set(value As String)
            SetValue(A_AlterarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Acessar_TelaProperty As DependencyProperty = DependencyProperty.Register("Acessar_Tela", GetType(String), GetType(JaltaRioDataGridCheckBoxCell))

    Public Property Acessar_Tela As String
        Get
            Return CType(GetValue(Acessar_TelaProperty), String)
        End Get
        Set(value As String)
            SetValue(Acessar_TelaProperty, value)
        End Set
    End Property


    ''' <summary>Answers whether the user may use the right A_Alterar of the screen Acessar_Tela; the program start sets it. Without it every change is allowed.</summary>
    Public Shared Property Permissao As Func(Of String, String, Boolean)

    Protected Overrides Sub OnToggle()
        If Permissao IsNot Nothing AndAlso Not String.IsNullOrEmpty(A_Alterar) AndAlso Not Permissao(Acessar_Tela, A_Alterar) Then Exit Sub
        MyBase.OnToggle()
    End Sub

End Class

''' <summary>
''' An item of a list offered for choice (combo boxes): the value kept and the text shown.
''' </summary>
Public Class JaltaRioClasseItem_Dados
    Inherits BindableBase

    Public Sub New()
    End Sub

    Public Sub New(Valor As Object, Descricao As String)
        _Valor = Valor
        _Descricao = Descricao
    End Sub

    Private _Valor As Object
    Public Property Valor As Object
        Get
            Return _Valor
        End Get
        Set(value As Object)
            SetProperty(_Valor, value)
        End Set
    End Property

    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    ''' <summary>
    ''' An item whose value is an enumeration member stands for that member (to read its code
    ''' or name).
    ''' </summary>
    Public Shared Narrowing Operator CType(Item As JaltaRioClasseItem_Dados) As [Enum]
        If Item Is Nothing Then Return Nothing
        Return DirectCast(Item.Valor, [Enum])
    End Operator

    Public Overrides Function ToString() As String
        Return If(_Descricao, If(_Valor Is Nothing, "", _Valor.ToString))
    End Function

End Class

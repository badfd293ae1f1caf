Imports System.Linq.Expressions
Imports System.Reflection

''' <summary>
''' Conditions and reads over the rows of any table by property name, for the searches whose
''' table is a type parameter.
''' </summary>
Friend Module Consultas

    Friend Function Propriedade(Tipo As Type, Nome As String) As PropertyInfo
        If String.IsNullOrEmpty(Nome) Then Return Nothing
        Return Tipo.GetProperty(Nome, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
    End Function

    ''' <summary>The value of the named property of the row (Nothing when it has none).</summary>
    Friend Function Ler_Valor(Linha As Object, Nome As String) As Object
        If Linha Is Nothing Then Return Nothing
        Dim P = Propriedade(Linha.GetType(), Nome)
        If P Is Nothing Then Return Nothing
        Return P.GetValue(Linha, Nothing)
    End Function

    ''' <summary>Row.Campo = Valor, with Valor converted to the property's type.</summary>
    Friend Function Igual(Of T)(Campo As String, Valor As Object) As Expression(Of Func(Of T, Boolean))
        Dim P = Propriedade(GetType(T), Campo)
        If P Is Nothing Then Return Nothing
        Dim Tipo_Base = If(Nullable.GetUnderlyingType(P.PropertyType), P.PropertyType)
        Dim Convertido As Object
        Try
            Convertido = If(Valor Is Nothing, Nothing, If(Tipo_Base.IsEnum, [Enum].ToObject(Tipo_Base, Valor), Convert.ChangeType(Valor, Tipo_Base)))
        Catch ex As Exception
            ' A value that cannot be a value of the field matches no row.
            Return Function(X As T) False
        End Try
        If Convertido Is Nothing AndAlso P.PropertyType.IsValueType AndAlso Nullable.GetUnderlyingType(P.PropertyType) Is Nothing Then Return Function(X As T) False
        Dim Parametro = Expression.Parameter(GetType(T), "X")
        Dim Lido As Expression = Expression.Property(Parametro, P)
        ' A number given for a text code (the screens hand CInt of the code shown) is that code with or without leading
        ' zeros: 1 finds "001" (its zeros made spaces, those on the left trimmed, the rest made zeros again).
        If Tipo_Base Is GetType(String) AndAlso IsNumeric(Valor) AndAlso Not TypeOf Valor Is String Then Lido = Expression.Call(Expression.Call(Expression.Call(Lido, "Replace", Nothing, Expression.Constant("0"), Expression.Constant(" ")), "TrimStart", Nothing, Expression.NewArrayInit(GetType(Char))), "Replace", Nothing, Expression.Constant(" "), Expression.Constant("0"))
        Dim Constante As Expression = Parametro_Valor(Convertido, P.PropertyType)
        Return Expression.Lambda(Of Func(Of T, Boolean))(Expression.Equal(Lido, Constante), Parametro)
    End Function

    ''' <summary>
    ''' Any of the text fields contains (or, Do_Inicio, starts with) Texto. Numeric fields match a
    ''' number equal to Texto.
    ''' </summary>
    Friend Function Contem(Of T)(Campos As IEnumerable(Of String), Texto As String, Do_Inicio As Boolean) As Expression(Of Func(Of T, Boolean))
        If String.IsNullOrWhiteSpace(Texto) OrElse Campos Is Nothing Then Return Nothing
        Texto = Texto.Trim()
        Dim Parametro = Expression.Parameter(GetType(T), "X")
        Dim Corpo As Expression = Nothing
        For Each Campo In Campos.Distinct(StringComparer.OrdinalIgnoreCase)
            Dim P = Propriedade(GetType(T), Campo)
            If P Is Nothing Then Continue For
            Dim Condicao As Expression = Nothing
            If P.PropertyType Is GetType(String) Then
                Dim Acesso = Expression.Property(Parametro, P)
                Dim Metodo = GetType(String).GetMethod(If(Do_Inicio, "StartsWith", "Contains"), {GetType(String)})
                Condicao = Expression.AndAlso(Expression.NotEqual(Acesso, Expression.Constant(Nothing, GetType(String))),
                                              Expression.Call(Acesso, Metodo, Parametro_Valor(Texto, GetType(String))))
            Else
                Dim Tipo_Base = If(Nullable.GetUnderlyingType(P.PropertyType), P.PropertyType)
                If Tipo_Base.IsPrimitive OrElse Tipo_Base Is GetType(Decimal) Then
                    Dim Numero As Decimal
                    If Decimal.TryParse(Texto, Numero) Then
                        Try
                            Dim Valor = Convert.ChangeType(Numero, Tipo_Base)
                            Condicao = Expression.Equal(Expression.Property(Parametro, P), Parametro_Valor(Valor, P.PropertyType))
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If
            If Condicao Is Nothing Then Continue For
            Corpo = If(Corpo Is Nothing, Condicao, Expression.OrElse(Corpo, Condicao))
        Next
        If Corpo Is Nothing Then Return Nothing
        Return Expression.Lambda(Of Func(Of T, Boolean))(Corpo, Parametro)
    End Function

    ''' <summary>Valor, of type Tipo, as a query parameter (read from a box, as a captured value is), not written into the SQL.</summary>
    Private Function Parametro_Valor(Valor As Object, Tipo As Type) As Expression
        Dim Caixa = Activator.CreateInstance(GetType(Runtime.CompilerServices.StrongBox(Of )).MakeGenericType(Tipo), {Valor})
        Return Expression.Field(Expression.Constant(Caixa), "Value")
    End Function

    ''' <summary>The query filtered by each condition given (Nothing ones skipped).</summary>
    Friend Function Filtrar(Of T)(Consulta As IQueryable(Of T), ParamArray Condicoes As Expression(Of Func(Of T, Boolean))()) As IQueryable(Of T)
        For Each C In Condicoes
            If C IsNot Nothing Then Consulta = Consulta.Where(C)
        Next
        Return Consulta
    End Function

End Module

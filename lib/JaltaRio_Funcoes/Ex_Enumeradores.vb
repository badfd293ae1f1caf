Imports System.Reflection
Imports System.Runtime.CompilerServices

''' <summary>
''' Reads the code, name and extra value that EnumeradorAttribute gives each enum member, finds a
''' member by its code or name, and lists an enum for a combo. A member without the attribute has its
''' number as code (in the type the enum's own attribute gives as its code: the operation kinds' are text)
''' and its identifier (underscores as spaces) as name.
''' </summary>
Public Module Ex_Enumeradores

    Private Function Atributo(Valor As [Enum]) As Object
        If Valor Is Nothing Then Return Nothing
        Return Atributo(Valor.GetType().GetField(Valor.ToString(), BindingFlags.Public Or BindingFlags.Static))
    End Function

    Private Function Atributo(Membro As MemberInfo) As Object
        If Membro Is Nothing Then Return Nothing
        ' Any attribute named EnumeradorAttribute counts, so enums of libraries below this one can
        ' carry their own.
        For Each A As Object In Membro.GetCustomAttributes(True)
            If A.GetType().Name = "EnumeradorAttribute" Then Return A
        Next
        Return Nothing
    End Function

    Private Function Propriedade(A As Object, Nome As String) As Object
        If A Is Nothing Then Return Nothing
        Dim P As PropertyInfo = A.GetType().GetProperty(Nome)
        If P Is Nothing Then Return Nothing
        Return P.GetValue(A, Nothing)
    End Function

    <Extension()>
    Public Function Ler_Codigo([Enum] As System.Enum) As Object
        Dim Valor As System.Enum = [Enum]
        Dim A = Atributo(Valor)
        If A IsNot Nothing Then
            Dim C = Propriedade(A, "Codigo")
            If C IsNot Nothing Then Return C
        End If
        Dim Tipo = TryCast(Propriedade(Atributo(Valor?.GetType()), "Codigo"), Type)
        If Tipo IsNot Nothing Then Return Convert.ChangeType(Convert.ToInt32(Valor), Tipo)
        Return Convert.ToInt32(Valor)
    End Function

    <Extension()>
    Public Function Ler_Nome([Enum] As System.Enum) As String
        Dim Valor As System.Enum = [Enum]
        Dim A = Atributo(Valor)
        If A IsNot Nothing Then
            Dim N = Propriedade(A, "Nome")
            If N IsNot Nothing AndAlso CStr(N) <> "" Then Return CStr(N)
        End If
        If Valor Is Nothing Then Return ""
        Return Valor.ToString().Replace("_", " ")
    End Function

    <Extension()>
    Public Function Ler_Adicional([Enum] As System.Enum) As Object
        Return Propriedade(Atributo([Enum]), "Adicional")
    End Function

    ''' <summary>
    ''' The member of TEnum whose code (Pelo_Nome False) or name (Pelo_Nome True) equals Valor; the
    ''' member's identifier also matches by name. Nothing found gives the default member.
    ''' </summary>
    Public Function Ler_Item(Of TEnum, TCodigo)(Valor As TCodigo, Optional Pelo_Nome As Boolean = False) As TEnum
        For Each Item As [Enum] In [Enum].GetValues(GetType(TEnum))
            If Pelo_Nome Then
                If Iguais(Ler_Nome(Item), Valor) OrElse Iguais(Item.ToString(), Valor) Then Return CType(CObj(Item), TEnum)
            ElseIf Iguais(Ler_Codigo(Item), Valor) Then
                Return CType(CObj(Item), TEnum)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>Ler_Item called on the text itself (Nome_Tela.Ler_Item(Of TEnum)(Pelo_Nome)).</summary>
    <Extension()>
    Public Function Ler_Item(Of TEnum)(Valor As String, Optional Pelo_Nome As Boolean = False) As TEnum
        Return Ler_Item(Of TEnum, String)(Valor, Pelo_Nome)
    End Function

    Private Function Iguais(A As Object, B As Object) As Boolean
        If A Is Nothing OrElse B Is Nothing Then Return A Is Nothing AndAlso B Is Nothing
        Return String.Equals(Convert.ToString(A).Trim(), Convert.ToString(B).Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Every member of the enum as a combo item, in declaration order, keeping only those the
    ''' filter accepts (no filter keeps all).
    ''' </summary>
    Public Function Listar(Of TEnum)(Tipo As Type, Optional Filtro As Func(Of Enum_Combo, Boolean) = Nothing) As Lista_Combo
        If Tipo Is Nothing Then Tipo = GetType(TEnum)
        Dim Lista As New Lista_Combo
        For Each Item As [Enum] In [Enum].GetValues(Tipo)
            Dim E As New Enum_Combo(Item, Ler_Codigo(Item), Ler_Nome(Item), Ler_Adicional(Item))
            If Filtro Is Nothing OrElse Filtro(E) Then Lista.Add(E)
        Next
        Return Lista
    End Function

End Module

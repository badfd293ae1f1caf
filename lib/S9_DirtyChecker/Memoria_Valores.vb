''' <summary>
''' The values a DirtyChecker took as saved (the base), per field, and the rule that tells a field changed: its value
''' differs from the base, an empty text counting as no value. While the checker is paused, what a field receives
''' becomes its base, so values written by code (a record being loaded) are not edits.
''' </summary>
Public Class Memoria_Valores

    Private ReadOnly _Base As New Dictionary(Of Object, Object)

    Public ReadOnly Property Campos As IEnumerable(Of Object)
        Get
            Return _Base.Keys.ToList()
        End Get
    End Property

    Public Function Contem(Campo As Object) As Boolean
        Return _Base.ContainsKey(Campo)
    End Function

    ''' <summary>Takes the value as the field's base (a field not yet known is added).</summary>
    Public Sub Definir_Base(Campo As Object, Valor As Object)
        _Base(Campo) = Valor
    End Sub

    ''' <summary>Adds a field not yet known, with its value as base; a known field keeps its base.</summary>
    Public Sub Registrar(Campo As Object, Valor As Object)
        If Not _Base.ContainsKey(Campo) Then _Base(Campo) = Valor
    End Sub

    ''' <summary>A field received a value: while paused it becomes the base. Returns True when the field is known.</summary>
    Public Function Recebeu_Valor(Campo As Object, Valor As Object, Pausado As Boolean) As Boolean
        If Not _Base.ContainsKey(Campo) Then Return False
        If Pausado Then _Base(Campo) = Valor
        Return True
    End Function

    Public Function Alterado(Campo As Object, Valor_Atual As Object) As Boolean
        Dim Base As Object = Nothing
        If Not _Base.TryGetValue(Campo, Base) Then Return False
        Return Not Mesmo_Valor(Base, Valor_Atual)
    End Function

    ''' <summary>True when any known field's current value (read with Ler) differs from its base.</summary>
    Public Function Algum_Alterado(Ler As Func(Of Object, Object)) As Boolean
        For Each Campo As Object In _Base.Keys.ToList()
            If Alterado(Campo, Ler(Campo)) Then Return True
        Next
        Return False
    End Function

    Public Sub Remover(Campo As Object)
        _Base.Remove(Campo)
    End Sub

    Public Sub Limpar()
        _Base.Clear()
    End Sub

    ''' <summary>Equal values; Nothing, DBNull and "" count as the same empty value; lists compare item by item.</summary>
    Public Shared Function Mesmo_Valor(A As Object, B As Object) As Boolean
        If Vazio(A) AndAlso Vazio(B) Then Return True
        If Vazio(A) OrElse Vazio(B) Then Return False
        If TypeOf A Is Object() AndAlso TypeOf B Is Object() Then
            Dim LA As Object() = DirectCast(A, Object()), LB As Object() = DirectCast(B, Object())
            If LA.Length <> LB.Length Then Return False
            For i As Integer = 0 To LA.Length - 1
                If Not Mesmo_Valor(LA(i), LB(i)) Then Return False
            Next
            Return True
        End If
        Return Object.Equals(A, B)
    End Function

    Private Shared Function Vazio(V As Object) As Boolean
        Return V Is Nothing OrElse TypeOf V Is DBNull OrElse (TypeOf V Is String AndAlso CStr(V) = "")
    End Function

End Class

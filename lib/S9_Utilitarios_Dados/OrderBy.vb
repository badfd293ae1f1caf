Imports System.Linq.Expressions

''' <summary>
''' One ordering of a search: the field (property name) and its direction.
''' </summary>
Public Class OrderBy

    Public Enum order
        asc = 0
        desc = 1
    End Enum

    Public Property Direcao As order
    Public Property Campo As String

    Public Sub New(Direcao As order, Campo As String)
        Me.Direcao = Direcao
        Me.Campo = Campo
    End Sub

    ''' <summary>
    ''' The query ordered by each of Ordens in turn (the first is the main ordering). Fields the
    ''' row type does not have are skipped.
    ''' </summary>
    Public Shared Function Aplicar(Of T)(Consulta As IQueryable(Of T), Ordens As IEnumerable(Of OrderBy)) As IQueryable(Of T)
        If Ordens Is Nothing Then Return Consulta
        Dim Primeira As Boolean = True
        For Each O In Ordens
            Dim Propriedade = If(String.IsNullOrEmpty(O.Campo), Nothing, GetType(T).GetProperty(O.Campo))
            If Propriedade Is Nothing Then Continue For

            Dim Parametro = Expression.Parameter(GetType(T), "X")
            Dim Seletor = Expression.Lambda(Expression.Property(Parametro, Propriedade), Parametro)
            Dim Metodo As String = If(Primeira, "OrderBy", "ThenBy") & If(O.Direcao = order.desc, "Descending", "")
            Consulta = Consulta.Provider.CreateQuery(Of T)(Expression.Call(GetType(Queryable), Metodo, {GetType(T), Propriedade.PropertyType}, Consulta.Expression, Expression.Quote(Seletor)))
            Primeira = False
        Next
        Return Consulta
    End Function

End Class

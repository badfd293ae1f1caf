''' <summary>
''' Result of a search of a data class. When Exception is set and no handler sets Handled, the
''' data class throws the exception after raising the event.
''' </summary>
Public Class Pesquisa_ConcluidaEventArgs
    Inherits EventArgs

    Public Sub New(Total_Registros As Integer, Itemsource As IEnumerable, Optional Exception As Exception = Nothing)
        Me.Total_Registros = Total_Registros
        Me.Itemsource = Itemsource
        Me.Exception = Exception
    End Sub

    ''' <summary>The error the search raised, or Nothing.</summary>
    Public Property Exception As Exception

    ''' <summary>Set by a handler that dealt with Exception.</summary>
    Public Property Handled As Boolean

    ''' <summary>Rows read by the search (the page read).</summary>
    Public Property Total_Registros As Integer

    Public ReadOnly Property Pesquisa_Retornou_Um_Resultado As Boolean
        Get
            Return Exception Is Nothing AndAlso Total_Registros = 1
        End Get
    End Property

    ''' <summary>The list the search filled.</summary>
    Public Property Itemsource As IEnumerable

    ''' <summary>
    ''' The object that asked for the search and the method to call on it, with its arguments,
    ''' once the search is over (Pesquisa_Continuacao of the data class).
    ''' </summary>
    Public Property Sender As Object
    Public Property Nome_do_Metodo As String
    Public Property Argumentos_do_Metodo As Object()

End Class

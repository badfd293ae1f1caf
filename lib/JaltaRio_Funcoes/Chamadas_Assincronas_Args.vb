''' <summary>
''' Handed to each call of a Lista_Chamadas_Assincronas: the call runs Chamar_Proxima when it is
''' done (at once, or later from a dialog's callback) to start the next one.
''' </summary>
Public Class Chamadas_Assincronas_Args
    Inherits EventArgs

    Private ReadOnly _Lista As Lista_Chamadas_Assincronas
    Private ReadOnly _Indice As Integer
    Private _Chamou As Boolean

    Friend Sub New(Lista As Lista_Chamadas_Assincronas, Indice As Integer)
        _Lista = Lista
        _Indice = Indice
    End Sub

    ''' <summary>
    ''' Starts the next call of the list; a second call for the same step does nothing.
    ''' </summary>
    Public Sub Chamar_Proxima()
        If _Chamou Then Exit Sub
        _Chamou = True
        _Lista.Executar_A_Partir(_Indice + 1)
    End Sub

End Class

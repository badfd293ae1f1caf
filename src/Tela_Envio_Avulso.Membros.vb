Partial Public Class Tela_Envio_Avulson

    ''' <summary>
    ''' The ad-hoc shipments panel's search: lists in the controller the shipments sent between the dates given (either
    ''' may be missing), which the criterion the panel checked names. Gives "" when the list was read, else the message
    ''' of the failure.
    ''' </summary>
    Public Function Buscar_Envios_Avulsos(Criterio As String, Data_Inicio As Date?, Data_Fim As Date?) As Task(Of String)
        Try
            Controlador.Buscar_Envios_Avulsos(Data_Inicio, Data_Fim)
            Return Task.FromResult("")
        Catch ex As Exception
            Return Task.FromResult(ex.Message)
        End Try
    End Function

End Class

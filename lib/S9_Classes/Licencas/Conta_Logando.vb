''' <summary>
''' Stands in for the maker's online customer account, where a branch release is registered before it counts. How
''' that service confirms a release is not known here, so it refuses every one: Falhou is always called.
''' </summary>
Public Module Conta_Logando

    ''' <summary>
    ''' Registers the release and its licences with the customer account: Concluiu when accepted, Falhou when not
    ''' (Som: the sound the dialogs play on a failure, passed on by the caller).
    ''' </summary>
    Public Sub Gravar_Conta_Logando(Liberacao As Object, Limitacoes As Object, Concluiu As Action, Falhou As Action, Optional Som As Object = Nothing)
        Falhou()
    End Sub

End Module

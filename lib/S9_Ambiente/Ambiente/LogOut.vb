Partial Public Module Ambiente

    ''' <summary>
    ''' Ends the logged-in employee's session: the current user is forgotten and the program closes,
    ''' so nobody keeps working with permissions that may have changed; the next start logs in again.
    ''' </summary>
    Public Sub LogOut()
        Usuario_Atual.Instancia = Nothing
        If System.Windows.Application.Current IsNot Nothing Then System.Windows.Application.Current.Shutdown()
    End Sub

End Module

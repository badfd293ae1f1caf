''' <summary>An open screen listed under the menu item it was opened from.</summary>
Public Class JaltaRioMiniatura

    Private ReadOnly _Tela As JaltaRioTela_Acoplavel

    Public Sub New(Tela As JaltaRioTela_Acoplavel)
        _Tela = Tela
    End Sub

    Public ReadOnly Property Tela As JaltaRioTela_Acoplavel
        Get
            Return _Tela
        End Get
    End Property

    Public ReadOnly Property Titulo As String
        Get
            Return _Tela.Titulo_Janela
        End Get
    End Property

    ''' <summary>Brings the screen back (into the work area, or its window to the front).</summary>
    Public Sub Exibir()
        If _Tela.Menu_Pai IsNot Nothing Then
            _Tela.Menu_Pai.Exibir(_Tela)
        ElseIf _Tela._Janela_Host IsNot Nothing Then
            _Tela._Janela_Host.Activate()
        End If
    End Sub

End Class

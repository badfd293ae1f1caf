Namespace Excecoes.Validacao

    ''' <summary>
    ''' A period (date range or count of days, months ...) is longer than the field Campo allows.
    ''' </summary>
    Public Class Periodo_Acima_Limites
        Inherits Exception

        Public ReadOnly Property Campo As String

        Public Sub New(Campo As String, Mensagem As String)
            MyBase.New(Mensagem)
            Me.Campo = Campo
        End Sub

    End Class

End Namespace

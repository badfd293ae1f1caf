''' <summary>Dates and numbers written out in words, in Portuguese.</summary>
Public Class Classe_Extenso

    Private Shared ReadOnly Meses As String() = {"Janeiro", "Fevereiro", "Março", "Abril", "Maio", "Junho",
                                                 "Julho", "Agosto", "Setembro", "Outubro", "Novembro", "Dezembro"}

    ''' <summary>The name of the month Mes (1 to 12), e.g. 3 gives "Março"; "" for any other number.</summary>
    Public Shared Function Mes_por_Extenso(Mes As Integer) As String
        If Mes < 1 OrElse Mes > 12 Then Return ""
        Return Meses(Mes - 1)
    End Function

End Class

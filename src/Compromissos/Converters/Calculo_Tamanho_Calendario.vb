' Splits an appointment's time range into three proportional star-sized lengths for a calendar
' laid out in half-hour slots. These are the empty minutes before the start, the appointment's own
' minutes and the empty minutes after the end. The start is rounded down and the end rounded up to
' a half-hour boundary, and the slot span is measured between them. The two padding amounts are
' then taken off that span to leave the middle share.
Namespace Compromissos.Converters
    Public Class Calculo_Tamanho_Calendario
        Public Shared Function Calcular_Tamanhos(ByVal Item As S9_Classe_Dados.View_Compromissos) As String()
            Dim Diferenca_min_total As Double
            Dim Qtd_Min_Tarde As Integer

            'Inicializar vars com caracteres de proporções diferentes
            Dim Qtd_Min_Cabecalho As Integer = 0
            Dim Qtd_Min_Desenho As Integer = 0
            Dim Qtd_Min_Final As Integer = 0
            'Variavel auxiliar para o tamanho total
            Dim hora_inicio As Integer
            Dim hora_fim As Integer
            Dim minuto_inicio As Integer
            Dim minuto_fim As Integer

            'Calcula as diferenças entre horário inicial e final
            hora_inicio = Item.Hora_Inicial_TimeSpan.Value.Hours
            minuto_inicio = Item.Hora_Inicial_TimeSpan.Value.Minutes
            If minuto_inicio >= 0 AndAlso minuto_inicio < 30 Then
                'Início da hora
                minuto_inicio = 0
            Else
                minuto_inicio = 30
            End If
            hora_fim = Item.Hora_Final_TimeSpan.Value.Hours
            minuto_fim = Item.Hora_Final_TimeSpan.Value.Minutes
            ' The end rounds up: a minute of 0 stays as it is, 1 to 30 becomes :30, and 31 to 59
            ' becomes the next full hour.
            If minuto_fim > 0 AndAlso minuto_fim <= 30 Then
                minuto_fim = 30
            ElseIf minuto_fim <> 0 Then
                minuto_fim = 0
                'acaba no começo de cima
                hora_fim = hora_fim + 1
            End If

            Diferenca_min_total = (New TimeSpan(hora_fim, minuto_fim, 0) - New TimeSpan(hora_inicio, minuto_inicio, 0)).TotalMinutes
            Qtd_Min_Tarde = CInt(Diferenca_min_total)

            'Cálculo quantidade de minutos de desenho
            If minuto_inicio < 30 Then
                Qtd_Min_Cabecalho = Item.Hora_Inicial_TimeSpan.Value.Minutes
            Else
                Qtd_Min_Cabecalho = Item.Hora_Inicial_TimeSpan.Value.Minutes - 30
            End If
            ' Example: 9:10 to 10:40 gives slots from 9:00 to 11:00 (120 min), a header of 10 and
            ' a final of 20. The middle is then 120 - 10 - 20 = 90, so the result is 10*, 90*,
            ' 20*.
            Qtd_Min_Final = (New TimeSpan(hora_fim, minuto_fim, 0) - Item.Hora_Final_TimeSpan.Value).TotalMinutes

            Qtd_Min_Tarde = Qtd_Min_Tarde - Qtd_Min_Cabecalho
            Qtd_Min_Tarde = Qtd_Min_Tarde - Qtd_Min_Final


            'Cria o array com os tamanhos
            Calcular_Tamanhos = {CStr(Qtd_Min_Cabecalho) & "*", CStr(Qtd_Min_Tarde) & "*", CStr(Qtd_Min_Final) & "*"}
        End Function


    End Class
End Namespace

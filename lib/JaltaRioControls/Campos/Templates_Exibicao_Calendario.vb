''' <summary>Como o JaltaRioCalendario mostra a agenda: o dia em meias horas ou os dias do mês.</summary>
Public Enum Templates_Exibicao_Calendario
    Calendario_XML
    Dias_Mes
End Enum

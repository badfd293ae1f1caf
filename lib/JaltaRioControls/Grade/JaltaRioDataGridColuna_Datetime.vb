''' <summary>A column of dates with their time, under its older name.</summary>
Public Class JaltaRioDataGridColuna_Datetime
    Inherits JaltaRioDataGridColuna_DataHora

End Class

''' <summary>
''' The kinds of the report of the CF-e issued (Tipo_Comparativo_Relatorio, key and caption) and the
''' one chosen (Tipo): the totals by day, by month, or each CF-e.
''' </summary>
Public Class Listas_Relatorio_Sat_CFe_Emitidos
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Const Por_Dia As Integer = 0
    Public Const Por_Mes As Integer = 1
    Public Const Por_Documento As Integer = 2

    Private _Tipo As Integer = Por_Documento

    Public ReadOnly Property Tipo_Comparativo_Relatorio As New Dictionary(Of Integer, String) From {
        {Por_Dia, "Totais por Dia"}, {Por_Mes, "Totais por Mês"}, {Por_Documento, "Por CF-e"}}

    Public Property Tipo As Integer
        Get
            Return _Tipo
        End Get
        Set(value As Integer)
            SetProperty(_Tipo, value)
        End Set
    End Property

End Class

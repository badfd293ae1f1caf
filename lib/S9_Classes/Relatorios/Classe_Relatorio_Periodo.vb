''' <summary>
''' The period a report or an export reads (Data_Inicial to Data_Final); by default from the first day of the month
''' to today, or the dates its class gives.
''' </summary>
Public MustInherit Class Classe_Relatorio_Periodo
    Inherits JaltaRio_Classe_Dados.BindableBase

    Private _Data_Inicial As Date?
    Private _Data_Final As Date?

    Protected Sub New()
        Me.New(New Date(Date.Today.Year, Date.Today.Month, 1), Date.Today)
    End Sub

    Protected Sub New(Data_Inicial As Date?, Data_Final As Date?)
        _Data_Inicial = Data_Inicial
        _Data_Final = Data_Final
    End Sub

    Public Property Data_Inicial As Date?
        Get
            Return _Data_Inicial
        End Get
        Set(value As Date?)
            SetProperty(_Data_Inicial, value)
        End Set
    End Property

    Public Property Data_Final As Date?
        Get
            Return _Data_Final
        End Get
        Set(value As Date?)
            SetProperty(_Data_Final, value)
        End Set
    End Property

End Class

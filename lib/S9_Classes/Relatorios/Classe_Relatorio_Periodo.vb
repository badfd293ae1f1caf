Imports S9_Excecao.Excecoes.Validacao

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

    ''' <summary>Both dates are required and the final one may not come before the initial one.</summary>
    Public Sub Validar_Periodo()
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
        If Data_Final.Value.Date < Data_Inicial.Value.Date Then Throw New Campo_Obrigatorio_Branco("Data Final", "A data final não pode ser anterior à data inicial.")
    End Sub

End Class

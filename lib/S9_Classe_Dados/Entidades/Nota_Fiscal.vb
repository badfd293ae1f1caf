Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Nota_Fiscal.
''' </summary>
Public Class Nota_Fiscal
    Inherits BindableBase

    Private _Ordem As Integer
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    ''' <summary>The models of fiscal document (their numbers: 55 NF-e, 65 NFC-e, 59 CF-e SAT).</summary>
    Public Enum Modelo_NF_Enum
        NF_MODELO_55 = 55
        CFE_MODELO_59 = 59
        NF_MODELO_65 = 65
    End Enum

End Class

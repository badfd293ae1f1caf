Imports JaltaRio_Funcoes
Imports S9_Ambiente

''' <summary>Report of the freights of the own fleet (table Frete, Tipo_Transporte "P"), as the carriers' one.</summary>
Public Class Classe_Frete_Proprio_Relatorio
    Inherits Classe_Frete_Relatorio

    Public Overrides ReadOnly Property Tipo_Transporte As String
        Get
            Return CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipo_Transporte.Proprio))
        End Get
    End Property

    Protected Overrides ReadOnly Property Titulo As String
        Get
            Return "Fretes Próprios"
        End Get
    End Property

End Class

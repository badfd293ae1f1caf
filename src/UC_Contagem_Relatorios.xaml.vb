' Declares a class holding a settable Tela_Contagem_Estoque reference, an Espera_Circular instance
' and a Boolean flag.
Imports S9_Classes
Imports System.Data.Entity
Imports S9_Funcoes

Public Class UC_Contagem_Relatorios

#Region "Atributos"

    Public Property Tela_Pai As Tela_Contagem_Estoque

    ''' <summary>
    ''' Created anew for each instance of the class when it is constructed.
    ''' </summary>
    Dim Tela_Espera As New Espera_Circular
    Dim Check_Grade As Boolean

#End Region

End Class

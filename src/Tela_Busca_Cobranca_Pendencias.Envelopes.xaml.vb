' Loads the filter's collection steps, but when no type is set and a step list already exists, it
' empties that list and loads nothing.
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Funcoes

Partial Public Class Tela_Busca_Cobranca_Pendencias
    Inherits System.Windows.Controls.UserControl

#Region "Funções Diversas"

    Private Async Function Carregar_Envelopes() As Task

        ' With an empty type and no list yet, this test fails, so steps are still loaded.
        If Controlador.Filtro.Tipo = "" AndAlso Controlador.Filtro.Lista_Passos IsNot Nothing Then

            Controlador.Filtro.Lista_Passos.Clear()
            Exit Function
        End If

        Await Controlador.Filtro.Carregar_Passos

    End Function

#End Region


End Class

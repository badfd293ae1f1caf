Imports System.Windows
Imports System.Windows.Controls
Imports S9_Funcoes

''' <summary>Runs a routine of a screen on a worker, with a wait indicator over a part of the screen while it lasts.</summary>
Public Module Modulo_Aguarde

    ''' <summary>How long a routine runs before its wait indicator shows (milliseconds).</summary>
    Public Enum Delay_Rotina
        Imediato = 0
        Rapido = 200
        Normal = 500
        Lento = 1000
    End Enum

    ''' <summary>
    ''' Runs Rotina on a worker; when it lasts longer than Atraso, a circular wait covers Grade until it ends. Foco
    ''' gets the focus afterwards (when given). An error of the routine is thrown to the caller.
    ''' </summary>
    Public Async Function Aguarde(Atraso As Delay_Rotina, Grade As Panel, Foco As UIElement, Rotina As Action) As Task
        Dim Trabalho = Task.Run(Rotina)
        Dim Espera As Espera_Circular = Nothing
        If Grade IsNot Nothing AndAlso Await Task.WhenAny(Trabalho, Task.Delay(CInt(Atraso))) IsNot Trabalho Then
            Espera = New Espera_Circular
            Grade.Children.Add(Espera)
        End If
        Try
            Await Trabalho
        Finally
            If Espera IsNot Nothing Then Grade.Children.Remove(Espera)
        End Try
        If Foco IsNot Nothing Then Foco.Focus()
    End Function

End Module

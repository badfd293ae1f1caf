' Keeps Maximo_Linhas within 0 to 1000 each time the field loses focus.
Imports System.Windows
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_Entradas_Configuracoes_Aleatorias

    Private Sub Maximo_Linhas_LostFocus(sender As Object, e As RoutedEventArgs) Handles Maximo_Linhas.LostFocus
        Const LIMITE_MINIMO As Decimal = 0
        Const LIMITE_MAXIMO As Decimal = 1000

        ' A value below the minimum becomes 100, not 0. For example, -5 becomes 100 and 1500
        ' becomes 1000.
        If Maximo_Linhas.Valor < LIMITE_MINIMO Then
            Maximo_Linhas.Valor = 100
        End If

        If Maximo_Linhas.Valor > LIMITE_MAXIMO Then
            Maximo_Linhas.Valor = 1000
        End If
    End Sub
End Class

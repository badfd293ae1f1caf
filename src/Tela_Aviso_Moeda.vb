Imports System.Windows.Controls
Imports S9_Funcoes

''' <summary>
''' The notice shown before a note is sent when the sale has products priced in a foreign currency (dollars): the note
''' is issued in reais by the company named.
''' </summary>
Public Class Tela_Aviso_Moeda

    Public Property Usuario_Razao_Social As String = ""
    Public Property Usuario_Nome_Fantasia As String = ""

    Public Sub Exibir(Tela_Raiz As Grid, Tela_Em_Si As Grid)
        Dim Empresa = If(String.IsNullOrEmpty(Usuario_Nome_Fantasia) OrElse Usuario_Nome_Fantasia = Usuario_Razao_Social, Usuario_Razao_Social,
                         Usuario_Razao_Social & " (" & Usuario_Nome_Fantasia & ")")
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Esta venda tem produtos com preço em dólar. A nota de " & Empresa &
                       " é emitida em reais, com os valores da venda.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio)
    End Sub

End Class

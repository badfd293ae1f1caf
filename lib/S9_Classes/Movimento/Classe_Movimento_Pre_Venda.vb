Imports System.Threading.Tasks

''' <summary>
''' A pre-sale (pré-venda) being written at the counter: before the save it must be held by the employee writing it
''' (not open at another checkout, Classe_Movimento_Checkout.Tomar_Movimento); after the save it is freed so that
''' the checkout may take it.
''' </summary>
Public Class Classe_Movimento_Pre_Venda

    Private ReadOnly _Controlador_Movimento As Classe_Movimento

    Public Sub New(Controlador_Movimento As Classe_Movimento)
        _Controlador_Movimento = Controlador_Movimento
    End Sub

    ''' <summary>Takes the written pre-sale for the current employee; another employee holding it stops the save.</summary>
    Public Function Antes_Gravar() As Task
        Dim Linha = _Controlador_Movimento.Linha
        If Linha IsNot Nothing AndAlso Linha.Ordem <> 0 AndAlso Not _Controlador_Movimento.Controlador_Checkout.Tomar_Movimento(Linha.Ordem) Then
            Throw New InvalidOperationException("A pré-venda está aberta por outro funcionário.")
        End If
        Return Task.FromResult(0)
    End Function

    ''' <summary>Frees the written pre-sale for the checkout.</summary>
    Public Sub Depois_Gravar()
        Dim Linha = _Controlador_Movimento.Linha
        If Linha IsNot Nothing AndAlso Linha.Ordem <> 0 Then _Controlador_Movimento.Controlador_Checkout.Fechou_Movimento(Linha.Ordem)
    End Sub

End Class

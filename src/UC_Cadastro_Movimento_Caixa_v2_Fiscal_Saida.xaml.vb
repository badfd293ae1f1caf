' Specializes the cash movement screen for fiscal use. It hands the base screen a fiscal
' controller through the overridden factory method. At construction it hides the cash credit
' information and, on every card and cheque payment panel, the add-value field, its button and its
' label.
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.DocProc
Imports JaltaRio_Funcoes
Imports System.Windows

Public Class Tela_Caixa_Movimento_Fiscal
    Inherits Tela_Caixa_Movimento_v2

    ''' <summary>
    ''' Returns the fiscal controller whenever the base type asks for its controller.
    ''' </summary>
    Protected Overrides Function Instanciar_Controlador() As Classe_Movimento_Caixa_v2
        Return New Classe_Movimento_Caixa_Fiscal
    End Function


    Public Sub New()
        Tornar_Hidden(UC_Dinheiro.Grid_Info_Credito)
        Tornar_Hidden(UC_Dinheiro.Titulo_Info_Credito)
        Tornar_Hidden(UC_Cartao_Convenio.Adic_Cartao_Convenio_Valor)
        Tornar_Hidden(UC_Cartao_Convenio.B_Adic_Cartao_Convenio_Valor)
        Tornar_Hidden(UC_Cartao_Convenio.Texto_Adic_Cartao_Convenio_Valor)
        Tornar_Hidden(UC_Cartao_Credito.Adic_Cartao_Credito_Valor)
        Tornar_Hidden(UC_Cartao_Credito.B_Adic_Cartao_Credito_Valor)
        Tornar_Hidden(UC_Cartao_Credito.Texto_Cartao_Credito_Valor)
        Tornar_Hidden(UC_Cartao_Debito.Adic_Cartao_Debito_Valor)
        Tornar_Hidden(UC_Cartao_Debito.B_Adic_Cartao_Debito_Valor)
        Tornar_Hidden(UC_Cartao_Debito.Texto_Adic_Cartao_Debito_Valor)
        Tornar_Hidden(UC_Cheque.Adic_Cheque_Valor)
        Tornar_Hidden(UC_Cheque.B_Adic_Cheque_Valor)
        Tornar_Hidden(UC_Cheque.Texto_Adic_Cheque_Valor)
        Tornar_Hidden(UC_Cheque_Pre.Adic_Cheque_Valor)
        Tornar_Hidden(UC_Cheque_Pre.B_Adic_Cheque_Valor)
        Tornar_Hidden(UC_Cheque_Pre.Texto_Adic_Cheque_Valor)
    End Sub

    Private Sub Tornar_Hidden(Elemento As FrameworkElement)
        ' Clearing both bindings first stops any bound visibility value from later overriding the
        ' fixed setting below.
        Elemento.SetBinding(Visibilidade.Visibilidade_AtualProperty, DirectCast(Nothing, String))
        Elemento.SetBinding(UIElement.VisibilityProperty, DirectCast(Nothing, String))
        ' Hidden rather than Collapsed, so the hidden elements still keep their layout space.
        Elemento.Visibility = Visibility.Hidden
    End Sub
End Class

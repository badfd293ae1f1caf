Imports System.Windows.Controls
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes

Public Class Classe_Calculadora
#Region "Calculadora"

    Private _Tela_Raiz, _Tela_em_Si As Grid
    ''' <summary>
    ''' WithEvents rewires the Handles clauses below whenever this field is reassigned, so only the
    ''' most recently created calculator raises events here.
    ''' </summary>
    Dim WithEvents _UC_Calculadora As UC_Calculadora

    ''' <summary>
    ''' The value the user confirmed on the calculator, passed on to whoever called it.
    ''' </summary>
    Public Event Retorna_Valor(ByVal Valor As Double)

    ''' <summary>
    ''' Every call builds a new calculator, so panels from earlier calls stop reaching these
    ''' handlers.
    ''' </summary>
    Public Sub Chama_Calculadora(ByVal Tela_Raiz As Grid, ByVal Tela_em_Si As Grid)
        _Tela_em_Si = Tela_em_Si
        _Tela_Raiz = Tela_Raiz
        _UC_Calculadora = New UC_Calculadora
        Exibir_Tela(_UC_Calculadora, Tela_Raiz, Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Cancel and a returned value both hide the panel the same way; a returned value is then
    ''' passed on through Retorna_Valor.
    ''' </summary>
    Private Sub _UC_Calculadora_Cancela_Calculadora() Handles _UC_Calculadora.Cancela_Calculadora
        Ocultar_Tela(_UC_Calculadora, 300, 0, True, Nothing, False, Nothing)
    End Sub

    Private Sub _UC_Calculadora_Retorna_Valor(ByVal Valor As Double) Handles _UC_Calculadora.Retorna_Valor
        Ocultar_Tela(_UC_Calculadora, 300, 0, True, Nothing, False, Nothing)
        RaiseEvent Retorna_Valor(Valor)
    End Sub

#End Region
End Class

' Supports the CNAB part of the bank accounts screen. The control finds its enclosing
' Tela_Contas_Bancarias through the visual tree. It uses that parent's controller to open a
' chart-of-accounts search when the Busca_Plano3 lookup is clicked. A converter relies on
' Converter_Zero_Branco in both directions and caps the code written back.
Imports S9_Telas.Tela_Contas_Bancarias
Imports JaltaRio_Funcoes
Imports S9_Ambiente

Public Class UC_Contas_Bancarias_Cnab
    Private _Tela_Pai As Tela_Contas_Bancarias
    ReadOnly Property Tela_Pai As Tela_Contas_Bancarias
        Get
            ' The result is cached after the first successful lookup, so while the control has no
            ' such parent the tree search repeats on every access.
            If _Tela_Pai Is Nothing Then _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Contas_Bancarias)(Me)
            Return _Tela_Pai
        End Get
    End Property


    Private Sub Busca_Plano3_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Plano3.Clicou_Lupa
        Tela_Pai.Controlador.Detalhe_Plano3_Cnab.Selecionar(Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, "Planos de Contas 3 - Busca", Me.Cnab_Nao_Gera_Taxa, Nothing, "", Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Me.Busca_Plano3, False, False, Nothing, Nothing, 0, True, True, True, "")
    End Sub
End Class

Class Converter_Codigo_Contas_Bancarias
    Inherits Converter_Zero_Branco

    Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object
        ' Forwards unchanged, so display follows the base converter and only ConvertBack differs.
        Return MyBase.Convert(value, targetType, parameter, culture)
    End Function

    Public Overrides Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object

        Dim Valor As Object = MyBase.ConvertBack(value, targetType, parameter, culture)

        ' Caps the code written back to the source at 30000 with LanreTor_S, otherwise at 9999.
        ' Entering 45000 stores 30000 or 9999, and values at or below the cap pass unchanged.
        If Ambiente.Clientes.LanreTor_S Then
            If Valor > 30000 Then
                Return 30000
            End If
        Else
            If Valor > 9999 Then
                Return 9999
            End If
        End If

        Return Valor

    End Function


End Class

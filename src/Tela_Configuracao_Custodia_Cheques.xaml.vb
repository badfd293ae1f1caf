' Opens two help pop-ups when their buttons are released, each anchored to its own button. Each
' handler keeps its pop-up in a Static local, one per form instance, so clicks while a pop-up is
' showing do nothing and a new one is built only after the last reports Fechado.
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Telas.Lib
Imports S9_Classes

Public Class Tela_Configuracao_Custodia_Cheques

    Private Sub B_Ajuda_Check_Valor_MouseDown() Handles B_Ajuda_Check_Valor.MouseUp
        Static AjudaValorrestante As Ajuda_Valor_Restante
        ' Nothing covers the first click; a closed pop-up is replaced, never reopened.
        If AjudaValorrestante Is Nothing OrElse AjudaValorrestante.Situacao = JaltaRioPopup_Situacao.Fechado Then
            AjudaValorrestante = New Ajuda_Valor_Restante
            Call AjudaValorrestante.Mostrar(Me, B_Ajuda_Check_Valor, Nothing)
        End If
    End Sub

    Private Sub B_Ajuda_Plano_Contas_Padrao_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Plano_Contas_Padrao.MouseUp
        Static AjudaPlanoContasCustodiaencerraadian As Ajuda_Plano_Contas_Padrao_Custodia_Cheque
        If AjudaPlanoContasCustodiaencerraadian Is Nothing OrElse AjudaPlanoContasCustodiaencerraadian.Situacao = JaltaRioPopup_Situacao.Fechado Then
            AjudaPlanoContasCustodiaencerraadian = New Ajuda_Plano_Contas_Padrao_Custodia_Cheque
            Call AjudaPlanoContasCustodiaencerraadian.Mostrar(Me, B_Ajuda_Plano_Contas_Padrao, Nothing)
        End If
    End Sub

End Class

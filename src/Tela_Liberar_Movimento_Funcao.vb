' Handles the release screen for a movement tied to a function, with the decision delegated to the
' event arguments. The constructor keeps the same arguments it hands to the base screen. Both
' overrides ask Args.Funcao_Especifica whether the employee selected in
' Controlador.Detalhe_Funcionario qualifies. On refusal they show a modal warning and leave Args
' unchanged; otherwise they store that employee's order in one of two fields.
Imports S9_Classes
Imports S9_Recursos
Imports S9_Funcoes
Imports S9_Excecao

Public Class Tela_Liberar_Movimento_Funcao
    Inherits Tela_Liberar_Movimento
    Dim Args As Funcao_Movimento_Validar_EventArgs

    Public Sub New(e As Funcao_Movimento_Validar_EventArgs)
        MyBase.New(e)
        Args = e
    End Sub

    Protected Overrides Sub Liberado()
        If Not Args.Funcao_Especifica(CInt(Controlador.Detalhe_Funcionario.Valor_Salvar)) Then
            Dialogo_Modal.Mostrar("Atenção", "A função atual não pode ser liberada pois o funcionário não possui permissão suficiente para a mesma.", B_Voltar)
            Exit Sub
        End If

        ' Reached only after the check passes, so a refused employee never overwrites
        ' Ordem_Funcionario_Substituir.
        Args.Ordem_Funcionario_Substituir = CInt(Controlador.Detalhe_Funcionario.Valor_Salvar)
    End Sub

    Protected Overrides Sub Liberado_Venda()
        If Not Args.Funcao_Especifica(CInt(Controlador.Detalhe_Funcionario.Valor_Salvar)) Then
            Dialogo_Modal.Mostrar("Atenção", "A função atual não pode ser liberada pois o funcionário não possui permissão suficiente para a mesma.", B_Voltar)
            Exit Sub
        End If

        ' Same check as Liberado; only the target field differs, letting the caller tell a sale
        ' release apart.
        Args.Ordem_Funcionario_Substituir_Permissoes = CInt(Controlador.Detalhe_Funcionario.Valor_Salvar)
    End Sub
End Class

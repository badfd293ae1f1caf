' Handles the release screen for a movement guarded by a screen permission, with all results
' written back to the event arguments. The selected employee may release either as a superuser,
' when the arguments allow it, or by holding a non-empty value for the permission named in the
' arguments. Liberado records the employee and the permission found. Liberado_Venda checks only
' when a permission name is given and records just the employee.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Recursos
Imports S9_Funcoes
Imports S9_Excecao

Public Class Tela_Liberar_Movimento_Permissoes
    Inherits Tela_Liberar_Movimento
    Dim _Args As Permissoes_Movimento_Validar_EventArgs
    Dim _Tela As String

    Public Sub New(Tela As String, e As Permissoes_Movimento_Validar_EventArgs)
        MyBase.New(e)
        _Tela = Tela
        _Args = e

        ' The sale release button stays visible unless the arguments explicitly turn it off.
        If Not _Args.Exibir_Libera_Venda Then
            B_Liberar_Venda.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    Protected Overrides Sub Liberado()
        Dim Permissao = Controlador.Retornar_Permissao(_Tela, False, _Args.Permissao_Especifica).FirstOrDefault
        Dim Ordem As Integer = CInt(Controlador.Detalhe_Funcionario.Valor_Salvar)

        ' Superuser shortcut needs both the flag in the arguments and a Funcionarios row with this
        ' Ordem marked Superusuario; with no matching row FirstOrDefault yields the default, so
        ' the permission check below runs instead.
        If _Args.Permitir_Diretamente_SuperUsuario AndAlso (From F In Controlador.Controlador_Funcionario.Contexto_Lista.Set(Of Funcionarios)()
                                                            Where F.Ordem = Ordem
                                                            Select F.Superusuario).FirstOrDefault Then

            'Permite liberar diretamente 

        ElseIf (Permissao.Valor Is Nothing OrElse Permissao.Valor.Trim.Length = 0) And
            Permissao.Valor_Money = 0 And
            Not Permissao.Valor_Boolean Then

            ' Refused only when the permission is empty in all three forms, e.g. Valor "  ",
            ' Valor_Money 0 and Valor_Boolean False; any one filled value passes.
            Dialogo_Modal.Mostrar("Atenção", "A função atual não pode ser liberada pois o funcionário não possui permissão suficiente para a mesma.", B_Voltar)
            Exit Sub
        End If

        ' When Nao_Substituir_Permissao is set the employee order is left as it was, yet
        ' Nova_Permissao below is still filled.
        If Not _Args.Nao_Substituir_Permissao Then
            _Args.Ordem_Funcionario_Substituir_Permissoes = CInt(Controlador.Detalhe_Funcionario.Valor_Salvar)
        End If
        ' Set on both the superuser and the permission path, so the caller receives the permission
        ' row looked up.
        _Args.Nova_Permissao = Permissao
    End Sub

    Protected Overrides Sub Liberado_Venda()
        ' A Nothing or blank permission name skips every check, so any selected employee is
        ' recorded.
        If _Args.Permissao_Especifica IsNot Nothing AndAlso _Args.Permissao_Especifica.Trim.Length > 0 Then
            Dim Permissao = Controlador.Retornar_Permissao(_Tela, False, _Args.Permissao_Especifica).FirstOrDefault
            Dim Ordem As Integer = CInt(Controlador.Detalhe_Funcionario.Valor_Salvar)

            If _Args.Permitir_Diretamente_SuperUsuario AndAlso (From F In Controlador.Controlador_Funcionario.Contexto_Lista.Set(Of Funcionarios)()
                                                                Where F.Ordem = Ordem
                                                                Select F.Superusuario).FirstOrDefault Then

                'Permite liberar diretamente 

            ElseIf (Permissao.Valor Is Nothing OrElse Permissao.Valor.Trim.Length = 0) And
                   Permissao.Valor_Money = 0 And
                   Not Permissao.Valor_Boolean Then

                Dialogo_Modal.Mostrar("Atenção", "A função atual não pode ser liberada pois o funcionário não possui permissão suficiente para a mesma.", B_Voltar)
                Exit Sub
            End If

        End If

        ' Unlike Liberado, this ignores Nao_Substituir_Permissao and never sets Nova_Permissao.
        _Args.Ordem_Funcionario_Substituir_Permissoes = CInt(Controlador.Detalhe_Funcionario.Valor_Salvar)
    End Sub
End Class

' Runs the parent screen's employee search and turns any failure into a warning dialog. When the
' error reports a required field left blank, focus returns to that field instead of the refresh
' button.
Imports System.Windows
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes

Partial Public Class EmployeeSearchScreen

    Private Async Function Pesquisar_Funcionario() As Task
        Try
            Await Tela_Pai.Controlador.Pesquisar()
        Catch ex As Campo_Obrigatorio_Branco
            ' Focus falls back to B_Atualizar unless the blank field is one mapped here. Only
            ' "Funcionário" is mapped, and it also marks the employee code box with the error
            ' text.
            Dim Controle_Foco As UIElement = B_Atualizar
            Select Case ex.Nome_Campo
                Case "Funcionário"
                    Controle_Foco = Tela_Pai.Busca_Codigo_Funcionario
                    Tela_Pai.Busca_Codigo_Funcionario.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            ' Any other error always returns focus to B_Atualizar.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Atualizar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Function

End Class

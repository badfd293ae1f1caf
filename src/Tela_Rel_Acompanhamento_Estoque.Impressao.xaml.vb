' Searches the stock follow-up data, opens the report and logs the print under the
' Recursos_Humanos module. Validation exceptions name a field, which gets an inline error and
' becomes the dialog's focus target. The Finally block hides the waiting screen on success and
' after every handler.
Imports System.Windows
Imports System.Windows.Controls

Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.WPF
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes

Imports S9_Classes
Imports S9_Excecao

Imports JaltaRio_Funcoes

Partial Public Class Tela_Rel_Acompanhamento_Estoque
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' The search is awaited before Abrir_Relatorio, so the report opens only after the controller
    ''' has loaded its data. If the search throws, neither the report nor the log entry happens.
    ''' </summary>
    Private Async Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs)

        ' Nothing until a handler picks a control; an unmatched field name passes Nothing to the
        ' dialog.
        Dim Tela_Foco As Control = Nothing
        Dim Combo_Foco As JaltaRioControls.JaltaRioComboBox = Nothing
        Dim Espera As New Espera_Circular
        Dim Critica As String = ""

        Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si, False, 100)

        Try

            Await Controlador.Pesquisar_Acompanhamento()
            ' Set before opening, so the report knows which control gets focus back when it
            ' closes.
            Relatorio.Retorno_Foco = btnImprimir
            Controlador.Abrir_Relatorio()

            Dim Mensagem As String = "Imprimiu relatório - " & Ex_Enumeradores.Ler_Nome(Controlador.Tipo_Relatorio)

            ' Reached only if both the search and Abrir_Relatorio return without throwing.
            S9_Classe_Dados.Util.Log.Log.Escrever(
                Util.Log.[Enum].Modulo.Recursos_Humanos,
                Util.Log.[Enum].Telas.Relatorio_RH_Acompanhamento_De_Estoque_De_Produtos_De_Terceiro,
                Util.Log.[Enum].Acao_INTERMEDIARIO.Imprimir,
                Mensagem)

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            Select Case ex.Nome_Campo

                Case "Filial"

                    Tela_Foco = Text_Filiais
                    Text_Filiais.Mensagem_Erro = ex.Message

                Case "Data Inicial"

                    Tela_Foco = Data_De
                    Data_De.Mensagem_Erro = ex.Message

                Case "Data Final"

                    Tela_Foco = Data_Fim
                    Data_Fim.Mensagem_Erro = ex.Message

            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                           ,, False, , Tamanhos_Dialogo_Modal.Pequeno_Alterar_Automaticamente, ,
                           Tela_Foco, Nothing)

        Catch ex As Excecoes.Validacao.Campo_Incorreto

            ' These are two separate checks, but a name equals at most one string, so at most one
            ' control is marked.
            If ex.Nome_Campo = "Data Inicial" Then

                Tela_Foco = Data_De
                Data_De.Mensagem_Erro = ex.Message

            End If
            If ex.Nome_Campo = "Filial Acesso" Then

                Tela_Foco = Text_Filiais
                Text_Filiais.Mensagem_Erro = ex.Message

            End If

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                           ,, False, , Tamanhos_Dialogo_Modal.Pequeno_Alterar_Automaticamente, ,
                           Tela_Foco, Nothing)

        Catch ex As Excecoes.Validacao.Campo_Corporate

            Select Case ex.Nome_Campo

                ' "Novo Código" maps to the cbo_Trocar combo; other names here only show the
                ' dialog.
                Case "Novo Código"
                    Tela_Foco = cbo_Trocar
                    cbo_Trocar.Mensagem_Erro = ex.Message

            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                           ,, False, , Tamanhos_Dialogo_Modal.Pequeno_Alterar_Automaticamente, ,
                           Tela_Foco, Nothing)

        Catch ex As Exception
            ' Unexpected errors use the title "Erro", and the focus target is whatever any handler
            ' set, normally Nothing.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message,
               ,, False, , Tamanhos_Dialogo_Modal.Pequeno_Alterar_Automaticamente, ,
               Tela_Foco, Nothing)

        Finally
            ' Runs for every path, including after a handler's dialog call returns, so the spinner
            ' created at the top is always hidden.
            Modulo_Animacoes.Ocultar_Tela(Espera)
        End Try

    End Sub

End Class

' Searches the employee voucher data, opens the report and logs the print under the Fiscal module.
' Validation exceptions give the named field an inline error and make it the dialog's focus
' target. The Finally block hides the waiting screen on every path.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Classe_Dados.Tabelas
Imports S9_Classe_Dados.Util.WPF
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Excecao


Partial Public Class Tela_Rel_Vales_De_Funcionarios
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' The search is awaited first, then the report's focus return is set and the report is opened.
    ''' Only then is the log written, so any throw along the way skips the remaining steps.
    ''' </summary>
    Private Async Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs)

        ' Starts as the print button, so the dialog always has a control to return focus to, even
        ' for unmatched names.
        Dim txt_Foco_Validacao As Control = btnImprimir

#Region "Variavéis de cada botão de impressão"
        Dim Critica As String = ""
#End Region

        Dim Espera As New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si)

        Try

            ' Loads the data that Abrir_Relatorio shows next.
            Await Controlador.Pesquisar_Acompanhamento()
            Relatorio.Retorno_Foco = btnImprimir
            Controlador.Abrir_Relatorio()

            ' The text is "Imprimiu relatório - " followed by the name Ex_Enumeradores.Ler_Nome
            ' returns for Controlador.Tipo_Relatorio.
            Critica = "Imprimiu relatório - " & Ex_Enumeradores.Ler_Nome(Controlador.Tipo_Relatorio)

            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Fiscal,
                                  S9_Classe_Dados.Util.Log.[Enum].Telas.Relatorio_Fiscal_Vales_De_Funcionarios,
                                  S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Imprimir, Critica)

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Names are compared as exact strings, and unmatched names still show the dialog with
            ' focus on btnImprimir.
            Select Case ex.Nome_Campo
                Case "Filial"
                    txt_Foco_Validacao = Text_Filiais
                    Text_Filiais.Mensagem_Erro = ex.Message
                Case "Data Inicial"
                    txt_Foco_Validacao = Data_De
                    Data_De.Mensagem_Erro = ex.Message
                Case "Data Final"
                    txt_Foco_Validacao = Data_Fim
                    Data_Fim.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                           ,, False, , Tamanhos_Dialogo_Modal.Pequeno_Alterar_Automaticamente, ,
                           txt_Foco_Validacao, Nothing)

        Catch ex As Excecoes.Validacao.Campo_Incorreto

            ' These are two separate checks, but a name equals at most one string, so at most one
            ' control is marked.
            If ex.Nome_Campo = "Data Inicial" Then
                txt_Foco_Validacao = Data_De
                Data_De.Mensagem_Erro = ex.Message
            End If

            If ex.Nome_Campo = "Filial Acesso" Then
                txt_Foco_Validacao = Text_Filiais
                Text_Filiais.Mensagem_Erro = ex.Message
            End If

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                           ,, False, , Tamanhos_Dialogo_Modal.Pequeno_Alterar_Automaticamente, ,
                           txt_Foco_Validacao, Nothing)

        Catch ex As Excecoes.Validacao.Campo_Corporate

            Select Case ex.Nome_Campo
                ' "Novo Código" maps to the cbo_Trocar combo.
                Case "Novo Código"
                    txt_Foco_Validacao = cbo_Trocar
                    cbo_Trocar.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                           ,, False, , Tamanhos_Dialogo_Modal.Pequeno_Alterar_Automaticamente, ,
                           txt_Foco_Validacao, Nothing)

        Catch ex As Exception
            ' Unexpected errors get the title "Erro" and keep focus on the print button unless a
            ' handler changed it.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message,
                           ,, False, , Tamanhos_Dialogo_Modal.Pequeno_Alterar_Automaticamente, ,
                           txt_Foco_Validacao, Nothing)

        Finally
            ' Runs for success and for every handler, so the spinner created for this click is
            ' always hidden.
            Modulo_Animacoes.Ocultar_Tela(Espera)
        End Try

    End Sub
End Class

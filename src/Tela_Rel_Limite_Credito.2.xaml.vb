Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Fontes
Imports S9_Funcoes

Partial Public Class Tela_Rel_Limite_Credito
    ''' <summary>
    ''' The message is collected in Erro and shown only after the animation is hidden, so the dialog
    ''' never appears over the waiting screen.
    ''' </summary>
    Private Async Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs)
        Dim Erro As String = ""
        ' This is the focus target when the failure does not name one of the two date fields.
        Dim ctrl_Err As Control = Me.btnImprimir
        Dim Espera_Circular As Espera_Circular = New Espera_Circular()
        Await Exibir_TelaAsync(Espera_Circular, Me.Tela_Raiz, Me.Tela_Em_Si)
        Try
            Await Me.Controlador.Pesquisar()

            ' The print is logged only after the report opens, so a failure while opening leaves
            ' no log entry.
            Relatorio.Retorno_Foco = Me.btnImprimir
            Me.Controlador.Abrir_Relatorio()

            Dim txt_Log As String = "Imprimiu relatório"
            Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.FINANCEIRO, S9_Classe_Dados.Util.Log.Enum.Telas.Relatorio_Gerador_Limite_Credito, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Relatório, txt_Log)
        Catch ex_Validacao As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            Erro = ex_Validacao.Message
            Dim Nome_Campo As String = ex_Validacao.Nome_Campo
            Select Case Nome_Campo
                Case "Data Início"
                    Me.Data_Inicio.Mensagem_Erro = ex_Validacao.Message
                    ctrl_Err = Me.Data_Inicio
                Case "Data Final"
                    Me.Data_Fim.Mensagem_Erro = ex_Validacao.Message
                    ctrl_Err = Me.Data_Fim
            End Select
        Catch ex As Exception
            Erro = Monta_String_Excecoes(ex)
        End Try

        Await Ocultar_TelaAsync(Espera_Circular)

        ' An empty Erro means the search and report succeeded.
        If Not String.IsNullOrEmpty(Erro) Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, _
                           "Atenção", Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, ctrl_Err)
        End If
    End Sub
End Class

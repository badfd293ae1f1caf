' Handles the print button of the discounted-sales report. It shows a circular wait overlay,
' awaits the controller's discounted-sales query, opens the report and writes a log entry.
' Validation exceptions are matched by field name to the input control that gets the error text
' and later takes focus from the dialog. Other exceptions only supply the message. The overlay is
' hidden once the try block ends, before any dialog opens.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Partial Public Class Tela_Rel_Vendas_Com_Desconto

    Private Async Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Funcoes.Limpa_Mensagens_Erro(Me)
        Dim Mensagem As String = ""
        ' The dialog focuses B_Imprimir unless a catch block below swaps in the control of the
        ' failing field.
        Dim _Controle As Control = B_Imprimir
        Dim _Espera As New Espera_Circular()
        Await Modulo_Animacoes.Exibir_TelaAsync(_Espera, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, True, Nothing)
        Try
            Await Controlador.Pesquisar_Vendas_Desconto()
            ' Set before Abrir_Relatorio, so the report already has its focus return target when
            ' it opens.
            Relatorio.Retorno_Foco = B_Imprimir
            Controlador.Abrir_Relatorio()
            'Adicionando dados ao log...
            Dim _Msg_Log As String = "Imprimiu relatório"
            Log.Escrever([Enum].Modulo.Relatorios, [Enum].Telas.Vendas_Com_Desconto, [Enum].Acao_INTERMEDIARIO.GET_PDF, _Msg_Log)
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            Mensagem = ex.Message
            Dim _Nome_Campo As String = ex.Nome_Campo
            ' A field name outside these three keeps focus on B_Imprimir but still shows the
            ' message.
            If _Nome_Campo = "Filial" Then
                _Controle = Busca_Filial
                Busca_Filial.Mensagem_Erro = ex.Message
            ElseIf _Nome_Campo = "Data Inicial" Then
                _Controle = DatePicker_Data_Inicial
                DatePicker_Data_Inicial.Mensagem_Erro = ex.Message
            ElseIf _Nome_Campo = "Data Final" Then
                _Controle = DatePicker_Data_Final
                DatePicker_Data_Final.Mensagem_Erro = ex.Message
            End If
        Catch ex As Excecoes.Validacao.Campo_Incorreto
            Mensagem = ex.Message
            Dim _Nome_Campo As String = ex.Nome_Campo
            ' "Filial Acesso" errors mark Busca_Filial, the same control used for a blank
            ' "Filial".
            If _Nome_Campo = "Filial Acesso" Then
                _Controle = Busca_Filial
                Busca_Filial.Mensagem_Erro = ex.Message
            End If
        Catch ex As Exception
            Mensagem = ex.Message
        End Try

        Await Modulo_Animacoes.Ocultar_TelaAsync(_Espera, 300, 0, True, False, Nothing)

        ' An empty message means no catch block ran, so no dialog is shown.
        If Not String.IsNullOrEmpty(Mensagem) Then
            Await Dialogo.ExibirAsync(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, _Controle, "", TextAlignment.Center, False, True, False)
        End If

    End Sub

End Class

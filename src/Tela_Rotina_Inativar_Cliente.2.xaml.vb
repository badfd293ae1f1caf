Imports System.Windows
Imports System.Windows.Controls
Imports S9_Excecao.Excecoes
Imports S9_Excecao
Imports S9_Funcoes
Imports JaltaRioControls

Partial Public Class Tela_Rotina_Inativar_Cliente
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Both failure paths only store the message, so the spinner is always hidden before any dialog
    ''' opens.
    ''' </summary>
    Private Async Sub B_Buscar_Click(sender As Object, e As RoutedEventArgs)
        Limpa_Mensagens_Erro(Me)
        Dim Mensagem_Erro As String = ""
        ' Defaults to the search button, so focus returns there when the error names no known
        ' field.
        Dim Campo_Erro As Control = B_Buscar

        Dim Espera As New Espera_Circular
        Await Exibir_TelaAsync(Espera, Tela_Raiz, Tela_Em_Si)

        Try
            Await Controlador.Busca_Clientes_Inativos()
        Catch ex As Validacao.Campo_Obrigatorio_Branco
            Select Case ex.Nome_Campo
                Case "Data"
                    Data_Ultima_Compra.Mensagem_Erro = ex.Message
                    Campo_Erro = Data_Ultima_Compra
                ' Type errors have no message slot on the control; only focus moves to
                ' Check_Cliente.
                Case "Tipo"
                    Campo_Erro = Check_Cliente
            End Select
            Mensagem_Erro = ex.Message
        Catch ex As Exception
            Mensagem_Erro = ex.Message
        End Try

        Await Ocultar_TelaAsync(Espera)
        If Not String.IsNullOrEmpty(Mensagem_Erro) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem_Erro, , , , , , , Campo_Erro)
        Else
            ' The empty-result notice appears only when the search raised no error.
            If Controlador.Lista_Clientes.Count = 0 Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Nenhum registro encontrado.", , , , , , , B_Buscar)
            End If

        End If
    End Sub
End Class

' Handles the Salvar button of the screen's control bar by running the controller's export behind
' a circular wait overlay and reporting how many notes were exported. A failure is caught into a
' local and handled after the Try, because VB does not allow Await inside a Catch block. A
' validation exception that names a field moves focus and the error text to that field. The
' overlay is hidden at the end, focusing the chosen control.
Imports System.Windows
Imports JaltaRioControls
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Excecao

''' <summary>
''' Interaction logic for Tela_SAT_Exportar_XML.xaml
''' </summary>
Partial Public Class Tela_SAT_Exportar_XML
    Inherits JaltaRioTela_Acoplavel

    Private Async Sub B_Exportar_Click(sender As Object, e As RoutedEventArgs) Handles Botoes_Controle_Tela.Salvar

        Dim wsEspera As New S9_Funcoes.Espera_Circular
        Dim clEx As Exception = Nothing
        ' Starts as the export button, so a success or an unmapped error returns focus there.
        Dim Campo_Focar As Object = B_Exportar

        Await Modulo_Animacoes.Exibir_TelaAsync(wsEspera, Tela_Raiz, Tela_em_Si)

        Try

            Dim Total_de_Notas_Exportadas As Integer

            ' The controller returns the count of exported notes; zero gets a "none found" message
            ' instead of a count.
            Total_de_Notas_Exportadas = Await _Controlador.Exportar()

            If Total_de_Notas_Exportadas = 0 Then
                Await Dialogo.ExibirAsync(Tela_Raiz, Tela_em_Si, "Atenção", "Não foram encontradas notas para serem exportadas.")
            Else
                ' For example, 3 shows "3 nota(s) exportada(s)."
                Await Dialogo.ExibirAsync(Tela_Raiz, Tela_em_Si, "Atenção", Total_de_Notas_Exportadas & " nota(s) exportada(s).")
            End If

        Catch ex As Exception
            clEx = ex
        End Try

        If clEx IsNot Nothing Then

            ' Nome_Campo selects among six fields; a name not listed leaves focus on B_Exportar.
            If TypeOf clEx Is Excecoes.Validacao.Campo_Obrigatorio_Branco Then

                Select Case CType(clEx, Excecoes.Validacao.Campo_Obrigatorio_Branco).Nome_Campo
                    Case "Filial"
                        Campo_Focar = Filial_Codigo
                    Case "Nota Inicial"
                        Campo_Focar = Nota_Inicial
                    Case "Nota Final"
                        Campo_Focar = Nota_Final
                    Case "Data Inicial"
                        Campo_Focar = Date_Data_Inicial
                    Case "Data Final"
                        Campo_Focar = Date_Data_Final
                    Case "Caminho"
                        Campo_Focar = Caminho
                End Select

            ElseIf TypeOf clEx Is Excecoes.Validacao.Campo_Incorreto Then

                ' Only two field names are mapped for this exception; any other leaves focus on
                ' B_Exportar.
                Select Case CType(clEx, Excecoes.Validacao.Campo_Incorreto).Nome_Campo
                    Case "Nota Inicial"
                        Campo_Focar = Nota_Inicial
                    Case "Data Inicial"
                        Campo_Focar = Date_Data_Inicial
                End Select

            End If

            ' Only a target implementing ICampoMensagemErro gets the message shown inline; any
            ' other target gets just the dialog.
            If TypeOf Campo_Focar Is ICampoMensagemErro Then
                CType(Campo_Focar, ICampoMensagemErro).Mensagem_Erro = clEx.Message
            End If

            Await Dialogo.ExibirAsync(Tela_Raiz, Tela_em_Si, "Atenção", clEx.Message)

        End If

        ' Runs on success and failure alike, handing Campo_Focar to the hide call as the control
        ' to focus.
        Await Modulo_Animacoes.Ocultar_TelaAsync(wsEspera, 300, 0, True, False, Campo_Focar)

    End Sub

End Class

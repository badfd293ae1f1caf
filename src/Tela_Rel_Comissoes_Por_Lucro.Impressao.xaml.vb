' Runs the commission report search and logs the print with the Tipo_Rel name under the
' Recursos_Humanos module. The shared Tela_Espera member is shown during the search. Handled
' errors each show an "Atenção" dialog without a focus target and hide Tela_Espera.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.WPF
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Excecao


Partial Public Class Tela_Rel_Comissoes_Por_Lucro
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' No field is marked with an inline error here; the dialog's message alone tells the user
    ''' which field failed.
    ''' </summary>
    Private Async Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click

        Try

            Dim Critica As String

            ' Tela_Espera is a member rather than a local, so every click shows and hides the same
            ' instance. The call sits inside Try, so a failure here reaches the general handler.
            Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si)
            Await Controlador.Pesquisar()

            ' Built only after Pesquisar completes, from the name Ex_Enumeradores.Ler_Nome returns
            ' for Controlador.Tipo_Rel.
            Critica = "Imprimiu relatório - " & Ex_Enumeradores.Ler_Nome(Controlador.Tipo_Rel)
            S9_Classe_Dados.Util.Log.Log.Escrever(
                Util.Log.[Enum].Modulo.Recursos_Humanos, Util.Log.[Enum].Telas.Relatorio_RH_Comissao_Por_Lucro, Util.Log.[Enum].Acao_INTERMEDIARIO.Imprimir,
                Critica)

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' The three listed fields get identical handling; the field-specific text comes from
            ' ex.Message.
            Select Case ex.Nome_Campo
                Case "Filial"
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                        ,, False, , Tamanhos_Dialogo_Modal.Pequeno_Alterar_Automaticamente, ,
                        )
                    ' The spinner is hidden after the dialog call, not before it.
                    Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
                Case "Data Inicial"
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                        ,, False, , Tamanhos_Dialogo_Modal.Pequeno_Alterar_Automaticamente, ,
                        )
                    Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
                Case "Data Final"
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                      ,, False, , Tamanhos_Dialogo_Modal.Pequeno_Alterar_Automaticamente, ,
                      )
                    Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
            End Select

        Catch ex As Excecoes.Validacao.Campo_Incorreto

            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                        ,, False, , Tamanhos_Dialogo_Modal.Pequeno_Alterar_Automaticamente, ,
                        )
                    Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
            End Select

        Catch ex As Exception
            ' Unexpected errors get the same "Atenção" title as validation errors here.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,
                      ,, False, , Tamanhos_Dialogo_Modal.Pequeno_Alterar_Automaticamente, ,
                      )
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
        End Try


    End Sub
End Class

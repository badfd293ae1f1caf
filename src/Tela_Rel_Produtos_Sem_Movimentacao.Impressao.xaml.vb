' Prints the report of products without movement. It shows a wait animation, awaits the
' controller's product search, logs the print with the selected type, calls Imprimir and hides the
' animation. Any exception hides the animation and hands the error to MostrarErro in the callback.
#Region "Using"

Imports S9_Classe_Dados.Util.Log
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Ambiente
Imports S9_Funcoes


#End Region

Partial Public Class Tela_Rel_Produtos_Sem_Movimentacao

#Region "Metodos"

#Region "Botões"

#Region "Imprimir"

    Private Async Function _Btn_Imprimir_Click() As Task

        'Animação espera
        Dim ctrlEspera = New Espera_Circular
        Await Modulo_Animacoes.Exibir_TelaAsync(ctrlEspera, Tela_Raiz, Tela_Em_Si)

        ' The product search is awaited first, so a failure there reaches the catch without
        ' logging or printing.
        Try

            'Busca Produtos
            Await Controlador.Buscar_ProdutosAsync

            'Log 
            Dim msg As String = "Imprimiu relatório - " & Controlador.Tipo_Selecionado
            Log.Escrever([Enum].Modulo.Comercial, [Enum].Telas.Relatório_Produtos_Sem_Movimentação, [Enum].Acao_INTERMEDIARIO.Imprimir_Relatórios, msg)

            'Imprimir
            Controlador.Imprimir()

            'Ocuta espera
            Modulo_Animacoes.Ocultar_TelaAsync(ctrlEspera)

        Catch ex As Exception

            Modulo_Animacoes.Ocultar_TelaAsync(ctrlEspera,
                                               Call_Back:=Sub()
                                                              MostrarErro(ex)
                                                          End Sub)

        End Try

    End Function

#End Region

#End Region

#End Region

End Class

' Runs the products-to-buy-by-demand search behind a wait animation and logs it, with no separate
' print call. Errors are collected into msgerro rather than shown inside the catch branches. A
' blank "Filial" marks Text_Filial1 and makes it the dialog's help target. After the animation is
' awaited closed, a non-empty msgerro opens an error dialog.
#Region "Imports"

Imports JaltaRioControls
Imports S9_Classe_Dados.Util.Log
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes


#End Region

Partial Public Class Tela_Rel_Produtos_Comprar_Demanda

#Region "Métodos"

#Region "Botões"

#Region "Imprimir"

    Private Async Function _Btn_Imprimir_Click() As Task Handles btnImprimir.Click

        ' Help target for the dialog. It remains the print button unless the blank-field case
        ' below matches.
        Dim objCtrError As Objeto_IdealGUI = btnImprimir
        ' Starts empty, so the check after the Try opens a dialog only when a catch stored a
        ' message.
        Dim msgerro As String = ""

        'Animação espera
        Dim ctrlEspera = New Espera_Circular
        Await Modulo_Animacoes.Exibir_TelaAsync(ctrlEspera, Tela_Raiz, Tela_Em_Si)

        Try

            'Busca Produtos
            Await _Controlador.Pesquisar_Compra_DemandaAsync

            'Log 
            Dim msg As String = "Imprimiu relatório"
            Log.Escrever([Enum].Modulo.Comercial, [Enum].Telas.Relatório_Produtos_Comprar_Demanda, [Enum].Acao_INTERMEDIARIO.Imprimir_Relatórios, msg)

        Catch ex As Campo_Obrigatorio_Branco

            msgerro = ex.Message

            ' Only "Filial" is mapped. For example, Nome_Campo = "Filial" sets Text_Filial1's
            ' error text and makes it the help target, while any other name keeps the print
            ' button.
            Select Case ex.Nome_Campo

                Case "Filial"

                    objCtrError = Text_Filial1
                    Text_Filial1.Mensagem_Erro = ex.Message
                    Exit Select

            End Select

        Catch ex As Exception
            msgerro = ex.Message
        End Try


        'Ocuta espera
        Await Modulo_Animacoes.Ocultar_TelaAsync(ctrlEspera)

        ' The dialog is opened only after the wait animation has been awaited closed, so the two
        ' never overlap.
        If Not String.IsNullOrEmpty(msgerro) Then

            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Erro",
                           msgerro,
                           bTamanho:=Tamanhos_Dialogo_Modal.Pequeno_1LIN_2BTN,
                           Objeto_Ajuda:=objCtrError)

        End If

    End Function

#End Region

#End Region

#End Region

End Class

' Updates the state tax burden. Confirming runs three steps in order: check the branches' states,
' import the XML file from the program's startup folder, then update the products' tax burden.
' When the window first renders, only the product update runs. On failure, each path saves its own
' configuration flag as False and shows the message. The close button is enabled on success and on
' failure.
Imports System.Windows
Imports S9_Excecao.Excecoes
Imports S9_Utilitarios_Dados
Imports S9_Funcoes

Partial Public Class Tela_Atualizar_Nova_Carga_Tributaria

    Private Async Sub B_Confirmacao_Click(sender As Object, e As RoutedEventArgs)

        Try


            Dim caminho_arquivo As String

            caminho_arquivo = S9_Ambiente.Ambiente.Sistema.StartUpPath & "\Carga_Tributaria_Estados.xml"

            Controlador.Verifica_Filiais_Estados()
            ' The steps run in sequence, so a throw in any step skips the steps after it and goes
            ' to a catch.
            Await Controlador.Importar_Arquivo_Carga_Tributaria_Estados3(caminho_arquivo)

            Await Controlador.Atualizar_Carga_Tributaria_Produtos_Estados()

            Me.B_Fechar.IsEnabled = True

        Catch ex1 As Validacao.Campo_Incorreto
            ' This catch must stay ahead of the general one, because Catch ex As Exception would
            ' also take Campo_Incorreto. Here the message shows under "Atenção" in a large dialog,
            ' and the flag reset is the same as in the general catch.
            Dim conf As New Classe_Configuracoes_Gerais
            conf.ATUALIZOU_NOVA_CARGA_TRIBUTARIA_2 = False
            conf.Salvar_Configuracoes()

            Me.B_Fechar.IsEnabled = True
            Controlador.Mensagem = ex1.Message
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", ex1.Message, , ,,, Tamanhos_Dialogo_Modal.Grande)

        Catch ex As Exception

            Dim conf As New Classe_Configuracoes_Gerais
            conf.ATUALIZOU_NOVA_CARGA_TRIBUTARIA_2 = False
            conf.Salvar_Configuracoes()

            Me.B_Fechar.IsEnabled = True
            Controlador.Mensagem = ex.Message
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Erro", ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' This handler runs only the product update, and on failure it clears a different flag,
    ''' ATUALIZOU_CARGA_TRIBUTARIA_APOS_CONVERTER.
    ''' </summary>
    Private Async Sub Tela_Atualizar_Nova_Carga_Tributaria_ContentRendered(sender As Object, e As EventArgs)


        Try

            Await Controlador.Atualizar_Carga_Tributaria_Produtos_Estados()
            Me.B_Fechar.IsEnabled = True

        Catch ex As Exception

            Dim conf As New Classe_Configuracoes_Gerais
            conf.ATUALIZOU_CARGA_TRIBUTARIA_APOS_CONVERTER = False
            conf.Salvar_Configuracoes()

            Me.B_Fechar.IsEnabled = True
            Controlador.Mensagem = ex.Message
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Erro", ex.Message)
        End Try

    End Sub
End Class

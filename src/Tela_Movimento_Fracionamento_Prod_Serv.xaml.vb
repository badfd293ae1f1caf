' Runs the product splitting action of this screen. A permission check for the current user comes
' first; if it passes, a waiting animation is shown and the controller validates the entered
' fields and then splits the product asynchronously. A success writes two logs and sends focus to
' the clear button. A blank required field marks the matching input with the message and focuses
' it again, and any other error goes to the controller's error handling.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports JaltaRio_Boletos
Imports S9_Funcoes
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class Tela_Movimento_Prod_Serv_Fracionamento
    Inherits JaltaRioTela_Acoplavel

#Region "Botões Chamar Tela Principal e Tela Superior"

    Private Async Sub Button_Fracionar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Fracionar.Click

        ' This is the default focus target. The blank-field handler swaps it for the input that
        ' failed, so the deferred handler focuses that input instead.
        Dim Controle_Foco As Control = Me.Button_Fracionar

        ' A refused permission ends the click before the animation or any other change.
        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Fracionamento_Produtos", Seguranca.Classe_Segurancas.Tipo_Funcao.Funcao_Permitido, Me.Button_Fracionar, "O usuário " & Ambiente.Usuario_Atual.Instancia.Apelido & " não pode efetuar o fracionamento de produtos.", True) Then
            Exit Sub
        End If

        Try
            ' The waiting control is created on the first click and reused on later ones.
            If Me._Espera Is Nothing Then
                Me._Espera = New Espera_Circular()
            End If
            Modulo_Animacoes.Exibir_Tela(Me._Espera, Me.Tela_Raiz, Me.Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            ' chama o Controller para fracionar
            Me.Controlador.Valida_Preenchimento()

            ' Valida_Preenchimento throws on a blank field, so the split is reached only when
            ' every required field is filled.
            Await Me.Controlador.Fraciona_Produtos()

            'Logando
            Me.Grava_Log("Produtos Fracionados", Funcoes_Util_Dados.Tipo_Log.Movimentacao)

            Dim msg As String = ""
            ' For example, quantity 3, product 100 and target 200 give "Fracionou 3 unidade(s) do
            ' produto 100 para o produto 200".
            msg = "Fracionou " & Me.Controlador.Quantidade_Produto & " unidade(s) do produto " & Me.Controlador.Codigo_Produto & " para o produto " & Me.Controlador.Produto_Fracionado_Selecionado.Codigo_Prod_Serv_Fracionado

            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Vendas, S9_Classe_Dados.Util.Log.Enum.Telas.Fracionamento, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Fracionado, msg)

            'retorna foco ao botao Limpar
            Me.Button_Limpar.Focus()

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            Dim Exc = ex
            ' A field name outside these three marks no input and leaves focus on the split
            ' button.
            Select Case Exc.Nome_Campo
                Case "Produto"
                    Controle_Foco = Me.TextBox_Codigo_Produto
                    Me.TextBox_Codigo_Produto.Mensagem_Erro = Exc.Message
                Case "Quantidade"
                    Controle_Foco = Me.TextBox_Qtd_Produto
                    Me.TextBox_Qtd_Produto.Mensagem_Erro = Exc.Message
                Case "Subproduto"
                    Controle_Foco = Me.ComboBox_Produtos_Fracionados
                    Me.ComboBox_Produtos_Fracionados.Mensagem_Erro = Exc.Message
            End Select
            ' Error display and focus are queued on the dispatcher, so they run after the catch
            ' block has finished.
            Dispatcher.BeginInvoke(Sub()
                                       Controlador.Tratar_Excecao_View(Exc, False)
                                       Controle_Foco.Focus()
                                   End Sub)
        Catch ex As Exception
            Dim Exc = ex
            Dispatcher.BeginInvoke(Sub()
                                       AtivaDesativaFrente()
                                       Controlador.Tratar_Excecao_View(Exc, False)
                                   End Sub)
        End Try

    End Sub

#End Region

End Class

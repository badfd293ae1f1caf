' Generates purchase orders from the selected pending orders: it validates them, shows a circular
' wait overlay, awaits generation, then logs each generated order and drops it from the
' controller's list. Failures are routed through two small holder classes whose methods run as the
' overlay's hide callback, clearing the shared _Espera field before showing the error dialog. A
' blank required field named "Operacao" additionally opens the configuration screen.
Imports System.Windows
Imports S9_Funcoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados

Partial Public Class Tela_Encomenda_Pedido_Compra

    Partial Private Class PurchaseOrderErrorClosure
        Public Validacao As Campo_Obrigatorio_Branco
        Public Tela As Tela_Encomenda_Pedido_Compra

        ''' <summary>A blank operation is shown, then the settings screen opens with its message.</summary>
        Public Sub MostrarValidacao()
            Tela._Espera = Nothing
            Dialogo.Exibir(Tela.Tela_Raiz, Tela.Tela_em_Si, "Pedido(s) não gerado(s)", Validacao.Message, Tamanho:=Tamanhos_Dialogo_Modal.Pequeno, CallBack_Depois:=
                Sub()
                    ' Only a blank field named "Operacao" opens the configuration screen; any
                    ' other blank field just shows the dialog.
                    If Validacao.Nome_Campo = "Operacao" Then Tela.Abrir_Tela_Configuracao(Validacao.Message)
                End Sub)
        End Sub
    End Class

    Partial Private Class ErrorContext
        Public Erro As Exception
        Public Tela As Tela_Encomenda_Pedido_Compra

        Public Sub MostrarErro()
            Tela._Espera = Nothing
            Dialogo.Exibir(Tela.Tela_Raiz, Tela.Tela_em_Si, "Pedido(s) não gerado(s)", Erro.Message, Tamanho:=Tamanhos_Dialogo_Modal.Pequeno)
        End Sub
    End Class

    Private Async Function Gerar_Pedidos() As Task
        Try
            Dim Encomendas = _Controlador_Encomendas_Entrada.Procura_Encomendas_Selecionadas()
            Dim Texto_Log As String = ""
            ' Nothing or an empty selection skips generation and shows a warning whose focus
            ' target is the branch code box.
            If Encomendas IsNot Nothing AndAlso Encomendas.Count > 0 Then
                Controlador_Encomendas_Entrada.Valida_Pedidos_Compra()
                _Espera = New Espera_Circular
                Modulo_Animacoes.Exibir_Tela(_Espera, Tela_Raiz, Tela_em_Si, False, 300, 0, True, Nothing, Nothing, True, Nothing)
                Await Controlador_Encomendas_Entrada.Gera_Pedidos_Compra(Dispatcher, Encomendas)
                For Each Encomenda In Encomendas
                    ' Two log entries are written per order: one with its own Sequencia, one with
                    ' the generated movement's sequence.
                    Grava_Log("Pedido de Compra Gerado. Sequência: " & Encomenda.Sequencia, Tipo_Log.Outros)
                    Texto_Log = "Gerou pedido de compra. Sequência: " & Encomenda.Sequencia_Movimento_Pedido
                    S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Compras, S9_Classe_Dados.Util.Log.[Enum].Telas.Encomenda_Pedido_Compra, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Nenhum, Texto_Log)
                    Controlador_Encomendas_Entrada.Controlador_Encomenda.Lista.Remove(Encomenda)
                Next
                _DChecker.Start()
            Else
                Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Selecione ao menos uma encomenda pendente.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, TextBox_Filial_Codigo, Nothing, "", TextAlignment.Center, False, True, False)
            End If
        Catch ex As Campo_Obrigatorio_Branco
            Dim Contexto As New PurchaseOrderErrorClosure
            Contexto.Tela = Me
            Contexto.Validacao = ex
            ' The dialog appears only after the 300 fade-out ends, because MostrarValidacao is
            ' passed as the hide callback, with the caught exception carried in the holder object.
            Modulo_Animacoes.Ocultar_Tela(_Espera, 300, 0, True, New Animacoes.Opacidade_CallBack(AddressOf Contexto.MostrarValidacao), False, Nothing)
        Catch ex As Exception
            Dim Contexto As New ErrorContext
            Contexto.Tela = Me
            Contexto.Erro = ex
            Modulo_Animacoes.Ocultar_Tela(_Espera, 300, 0, True, New Animacoes.Opacidade_CallBack(AddressOf Contexto.MostrarErro), False, Nothing)
        End Try
    End Function

End Class

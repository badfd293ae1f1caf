' Synchronous print handler for the multi-period sales report. It runs the controller's sales
' query, opens the report with focus returning to btnImprimir, and logs under the Movimento
' module. Each failure shows a small dialog titled by the kind of exception, and the dialog's
' focus target depends on the field named in it.
Imports S9_Classe_Dados.Util.Log
Partial Public Class Tela_Rel_Vendas_Varios_Periodos

    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        Dim Controle_Foco As Object = btnImprimir

        Try
            Controlador.Pesquisar_Vendas()
            S9_Classes.Relatorio.Retorno_Foco = btnImprimir
            Controlador.Abrir_Relatorio()
            Log.Escrever([Enum].Modulo.Movimento, "Vendas em Vários Períodos - Analítico", [Enum].Acao_INTERMEDIARIO.Imprimir, "Imprimiu relatório")

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            ' Only this field name moves focus and sets an error text; other names keep
            ' btnImprimir.
            If ex.Nome_Campo = "Filial Acesso" Then
                Controle_Foco = _UC_Rel_Vendas_Varios_Periodos_Geral.Text_Filial
                _UC_Rel_Vendas_Varios_Periodos_Geral.Text_Filial.Mensagem_Erro = ex.Message
            End If
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Erro:=Controle_Foco, Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' A blank "Datas" sends focus to B_Adicionar_Data without setting any error text.
            If ex.Nome_Campo = "Datas" Then Controle_Foco = _UC_Rel_Vendas_Varios_Periodos_Geral.B_Adicionar_Data
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Erro:=Controle_Foco, Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno)

        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Foco_Erro:=Controle_Foco, Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno)

        End Try

    End Sub

End Class

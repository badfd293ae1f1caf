' Prints the stock and sales by grade report: it clears old error marks, shows a circular wait
' overlay created for this call, copies the colors and sizes selected in the user control into the
' controller, awaits the print and logs the report type. Validation exceptions choose the control
' to focus and either mark that control directly or keep a message for a dialog shown after the
' overlay is hidden.
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Classe_Dados.Util.Log
Imports JaltaRioControls

Partial Public Class Tela_Rel_Estoque_Vendas_Grade
    Inherits JaltaRioTela_Acoplavel


    Private Async Sub Imprimir(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Invalido As String
        Dim Lista_Invalido As Object

        'variável responsável por limpar o erro
        Invalido = Nothing
        Lista_Invalido = Nothing

        ' Clearing first stops marks from an earlier failed attempt from staying on inputs that
        ' are now valid.
        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)


        Dim _Espera As New Espera_Circular

        Try

            Await Modulo_Animacoes.Exibir_TelaAsync(_Espera, Tela_Raiz, Tela_Em_Si, Desabilita_Tela:=True, Duracao_Animacao:=300, Delay_Animacao:=0, Habilita_Tela:=True)

            ' Both controller lists are emptied before refilling so they hold only the current
            ' selection instead of items from earlier clicks.
            Controlador.Cores_Selecionadas.Clear()
            For Each vc_Item As Object In Me._UC_Rel_Estoque_Venda_Grade.Lista_Cores.SelectedItems
                Controlador.Cores_Selecionadas.Add(vc_Item)
            Next

            Controlador.Tamanhos_Selecionados.Clear()
            For Each vc_Item As Object In Me._UC_Rel_Estoque_Venda_Grade.Lista_Tamanhos.SelectedItems
                Controlador.Tamanhos_Selecionados.Add(vc_Item)
            Next

            Await Controlador.Imprimir()

            Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Heranca, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_RelEstoqueVendasGrades, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.OUTROS, "Imprimiu relatório - " & JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Controlador.Tipo_Relatorio))

        Catch ex_Validacao As Validacao.Valor_Fora_Limites
            ' An out-of-range value is always attributed to the size list.
            Lista_Invalido = Me._UC_Rel_Estoque_Venda_Grade.Lista_Tamanhos
            Invalido = ex_Validacao.Message

        Catch ex_Validacao As Validacao.Campo_Obrigatorio_Branco

            Select Case ex_Validacao.Nome_Campo
                Case "Tamanho"
                    Lista_Invalido = Me._UC_Rel_Estoque_Venda_Grade.Lista_Tamanhos
                    Invalido = ex_Validacao.Message
                Case "Cores"
                    Lista_Invalido = Me._UC_Rel_Estoque_Venda_Grade.Lista_Cores
                    Invalido = ex_Validacao.Message
                ' Date and branch errors are marked on the input and only set the focus target;
                ' Invalido stays Nothing, so no dialog follows for them.
                Case "Data Inicial"
                    Me._UC_Rel_Estoque_Venda_Grade.Dtp_Inicio.Mensagem_Erro = ex_Validacao.Message
                    Lista_Invalido = Me._UC_Rel_Estoque_Venda_Grade.Dtp_Inicio
                Case "Data Final"
                    Me._UC_Rel_Estoque_Venda_Grade.Dtp_Fim.Mensagem_Erro = ex_Validacao.Message
                    Lista_Invalido = Me._UC_Rel_Estoque_Venda_Grade.Dtp_Fim
                Case "Filial"
                    Me._UC_Rel_Estoque_Venda_Grade.Text_Filial.Mensagem_Erro = ex_Validacao.Message
                    Lista_Invalido = Me._UC_Rel_Estoque_Venda_Grade.Text_Filial
            End Select

        Catch ex As Exception

            ' This dialog opens while the wait overlay is still visible, since the overlay is
            ' hidden only after the Try block.
            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Erro",
                           ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.Medio, Controle_Foco_Ao_Concluir:=Lista_Invalido)

        End Try

        ' Runs on every path because each exception is caught above, and it is awaited so the
        ' pending dialog appears only once the overlay is gone.
        Await Modulo_Animacoes.Ocultar_TelaAsync(_Espera, Delay_Animacao:=0, Animacao_Drop:=False)

        ' Invalido is set for out-of-range values and for blank size or color lists, so only those cases reach this dialog.
        If Invalido IsNot Nothing Then
            Await Dialogo.ExibirAsync(Tela_Raiz, Tela_Em_Si, "Atenção", Invalido, Tamanho:=Tamanhos_Dialogo_Modal.Medio, Controle_Foco_Ao_Concluir:=Lista_Invalido)
        End If

    End Sub
End Class

Imports System.Windows
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados.Util
Imports JaltaRio_Funcoes

Partial Public Class Tela_Financeiro_Minha_Lista_Devolucao_Descontados
    Inherits Tela_Financeiro_Minha_Lista_Devolucao

    ''' <summary>
    ''' Returns discounted cheques or invoices using the payment forms chosen on the second screen;
    ''' errors are caught and not shown.
    ''' </summary>
    Public Overrides Async Sub Clicou_Executar_Acao()
        Try
            ' Must be set before processing so the return can use the chosen payment forms.
            CType(Controlador_Devolucao, Classe_Financeiro_Contas_Manutencao_v2).Formas_Recebimento_Pagamento = _Formas_Recebimento.Controlador
            Await Controlador_Devolucao.Processar_Devolucao()
            Modulo_Animacoes.Ocultar_Tela(_Tela_Dev_Cheques)
            Modulo_Animacoes.Ocultar_Tela(_Formas_Recebimento)
            CType(Controlador_Devolucao, Classe_Financeiro_Contas_Manutencao_v2).Formas_Recebimento_Pagamento = Nothing

            Controlador.Minha_Lista.Clear()
            For Each Item In Controlador.Lista_Selecionados
                ' Logs the total value and emission and due dates as dd/MM/yyyy, one entry per
                ' selected item.
                Dim Texto_Log = "Devolução de Cheque/Fatura descontada. Cliente: " & Item.Codigo_Cliente & ".  Descrição: " & Item.Descricao & ".  Valor: " & Format(Item.Valor_Total, "###,###,##0.00") & ".  Emissão: " & Format(Item.Data_Emissao, "dd/MM/yyyy") & ".  Vencimento: " & Format(Item.Data_Vencimento, "dd/MM/yyyy")
                Log.Log.Escrever(Log.[Enum].Modulo.Telas, Log.[Enum].Telas.Financeiro_Minha_Lista_Devolução_Descontados, Log.[Enum].Acao_INTERMEDIARIO.Salvar, Texto_Log)
            Next
            Observable.RemoveRange(Controlador.Lista_Filtrada, Controlador.Lista_Selecionados)

        Catch ex As Exception
            'Não mostra o erro

        End Try

    End Sub

End Class

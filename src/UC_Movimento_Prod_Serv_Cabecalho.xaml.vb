' Header control for entering product or service lines of a movement. Confirma_Prod_Serv adds the
' current item line, edits it, or only recomputes totals, then starts a fresh line seeded with the
' movement's price table, both salespeople and the commissioned person. Each required-field
' failure is routed to its input control, which gets the message and focus. Other known exceptions
' open a warning dialog tied to a field.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Partial Public MustInherit Class UC_Movimento_Prod_Serv_Cabecalho
    Inherits UserControl
    Implements INotifyPropertyChanged

    Public Async Function Confirma_Prod_Serv(vApenas_Totalizar As Boolean, vValidar As Boolean) As Task
        ' The yield lets the caller go on first, so the rest of the method runs as a later
        ' continuation.
        Await Task.Yield()

        ' This is the default focus target, and only the required-field handler uses it.
        Dim vControle_Foco As UIElement = Busca_ProdServ

        Try
            If Not vApenas_Totalizar Then
                ' A line whose Ordem and Numero_Linha are both 0 is treated as new and added. For
                ' example, Ordem 0 with Numero_Linha 3 goes to Edita_Prod_Serv instead.
                If Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem = 0 AndAlso Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Numero_Linha = 0 Then
                    Antes_Adiciona_Prod_Serv(Controlador_Movimento.Controlador_Itens.Linha)
                    Controlador_Movimento.Adiciona_Prod_Serv(vValidar)
                Else
                    Controlador_Movimento.Edita_Prod_Serv(vValidar)
                End If
            Else
                Controlador_Movimento.Calcula_Campos_Totalizadores(Nothing)
            End If

            ' This runs after an add, an edit or a totals pass alike. Any exception skips it, so
            ' the current line stays in place for correction.
            Controlador_Movimento.Controlador_Itens.Nova_Linha()
            Controlador_Movimento.Controlador_Itens.Inicializa_Padroes_Linha(Controlador_Movimento.Linha.Ordem_Tabela_Preco, Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem, Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem, Controlador_Movimento.Controlador_Comissionado.Linha.Ordem, Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo, Controlador_Movimento.Controlador_Vendedor_1.Linha.Nome, Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo, Controlador_Movimento.Controlador_Vendedor_2.Linha.Nome, Controlador_Movimento.Controlador_Comissionado.Linha.Codigo, Controlador_Movimento.Controlador_Comissionado.Linha.Nome)

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' A field name with no matching case sets no message and leaves focus on
            ' Busca_ProdServ. "Vendedor" and "Vendedor 1" both mark the same control.
            Select Case ex.Nome_Campo
                Case "Produto"
                    vControle_Foco = Busca_ProdServ
                    Busca_ProdServ.Mensagem_Erro = ex.Message
                Case "Tabela Preço"
                    vControle_Foco = Tabela_Por_Linha
                    Tabela_Por_Linha.Mensagem_Erro = ex.Message
                Case "Vendedor"
                    vControle_Foco = Vendedor
                    Vendedor.Mensagem_Erro = ex.Message
                Case "Vendedor 1"
                    vControle_Foco = Vendedor
                    Vendedor.Mensagem_Erro = ex.Message
                Case "Vendedor 2"
                    vControle_Foco = Vendedor2
                    Vendedor2.Mensagem_Erro = ex.Message
                Case "Preço Unitário"
                    vControle_Foco = Preco_Un
                    Preco_Un.Mensagem_Erro = ex.Message
                Case "Quantidade", "Qtde."
                    vControle_Foco = Qtde
                    Qtde.Mensagem_Erro = ex.Message
            End Select
            vControle_Foco.Focus()

        Catch ex As Excecoes.Movimento.Produto_Bloqueado
            Exibir_Dialogo("Atenção", ex.Message, Busca_ProdServ, False, Nothing, False)

        Catch ex As Excecoes.Movimento.Preco_Final_Invalido
            Exibir_Dialogo("Atenção", ex.Message, Preco_Un, False, Nothing, False)

        Catch ex As Excecoes.Movimento.Movimentacao_Ja_Efetivada
            Exibir_Dialogo("Atenção", ex.Message, Preco_Un, False, Nothing, False)

        Catch ex As Excecoes.Movimento.Imposto_Nao_Encontrado
            Exibir_Dialogo("Atenção", ex.Message, Busca_ProdServ, False, Nothing, False)

        Catch ex As Exception
            Exibir_Dialogo("Atenção", ex.Message, Busca_ProdServ, False, Nothing, False)
        End Try
    End Function

    Protected Async Sub Inicia_Adicionar_Item()
        Await Adicionar_Item()
    End Sub

End Class

Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Input

Partial Public Class UC_Movimento_Layout_Mercado_Cabecalho_Prod_Serv
    Inherits System.Windows.Controls.UserControl
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Botões Chamar Tela Principal e Tela Superior"

    Private Async Sub Button_Adicionar_Telas_Click(sender As Object, e As RoutedEventArgs) Handles Button_Adicionar.Click
        ' The database connection is checked before the item is added.
        Me.Verifica_Conexao_Base_Dados()
        Await Me.Adicionar_Item()
    End Sub

    Private Sub Button_Editar_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub Button_Excluir_Click(sender As Object, e As RoutedEventArgs)

    End Sub

#End Region

#Region "Adicionar Itens Produto Paga Royalt"

    Private Async Sub Adicionar_Item_Produto_Paga_Royalt(Item As Movimento_Item_Saida) Handles Controlador.Adicionar_Item_Produto_Paga_Royalt

        Try

            ' Line number 0 marks an item not yet stored, so it is added. Otherwise the existing
            ' line is edited.
            If Item.Linha_Banco_Dados.Numero_Linha = 0 Then

                Await Controlador_Movimento.Adiciona_Prod_Serv(Item)

            Else

                Controlador_Movimento.Edita_Prod_Serv(Item)

            End If

            Me.Tela_Pai.Descer_Lista_Itens()

            ' Optional technician, completion and FCI fields are hidden again for the next line.
            Me.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_TECNICO1 = False
            Me.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_TECNICO2 = False
            Me.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_CHECK_SERVICO_CONCLUIDO = False
            Me.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_FCI = False

            ' Read before Nova_Linha replaces the current line. A nonzero customer table overrides
            ' it: previous 2, customer 5 gives 5; customer 0 keeps 2.
            Dim Tabela_Preco As Integer = Me.Controlador_Movimento.Controlador_Itens.Linha.Linha_Banco_Dados.Ordem_Tabela_Preco

            Me.Controlador_Movimento.Controlador_Itens.Nova_Linha()

            If Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco <> 0 Then

                Tabela_Preco = Me.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem_Tabelas_Preco

            End If

            Me.Controlador_Movimento.Controlador_Itens.Inicializa_Padroes_Linha(Tabela_Preco, Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem, Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem, Me.Controlador_Movimento.Controlador_Comissionado.Linha.Ordem, Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Codigo, Me.Controlador_Movimento.Controlador_Vendedor_1.Linha.Nome, Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo, Me.Controlador_Movimento.Controlador_Vendedor_2.Linha.Nome, Me.Controlador_Movimento.Controlador_Comissionado.Linha.Codigo, Me.Controlador_Movimento.Controlador_Comissionado.Linha.Nome)

            ' Milliseconds since midnight, at most 86,400,000, so it fits in an Integer.
            MovementScreenBase.Momento_Fim = CInt(Now.TimeOfDay.TotalMilliseconds())

            Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

        Catch Exc As Exception

            ' Any failure skips the remaining steps, so the next line may not be reset.
            Me.Exibir_Dialogo("Atenção", Exc.Message, Nothing, False, Nothing, False)

        End Try

    End Sub

#End Region

End Class

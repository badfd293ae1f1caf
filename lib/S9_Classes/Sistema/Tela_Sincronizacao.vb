Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes

Namespace Global.S9_Sync_Classes

    ''' <summary>
    ''' Spreads a register's row to the other rows that depend on it, over the screen that asked, with a wait overlay.
    ''' Configura_Busca_Linha_Busca gives it the row saved and the search field of the screen; Sincroniza_Acessar_Todos_Funcionarios
    ''' releases the price table of that row to every registered employee (a row of View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco
    ''' per employee who has none for it), shows what failed, searches again in the search field and raises
    ''' Tela_Sincronizacao_Concluida.
    ''' </summary>
    Public Class Tela_Sincronizacao

        ''' <summary>Raised on the screen's thread when the synchronization ended, whether it failed or not.</summary>
        Public Event Tela_Sincronizacao_Concluida()

        Private ReadOnly _Tela_Raiz As UIElement
        Private ReadOnly _Tela_Pai As Object
        Private ReadOnly _Exibir_Espera As Boolean
        Private ReadOnly _Tela_Em_Si As UIElement

        Private _Linha As Object
        Private _Busca As JaltaRioTextBox

        Public Sub New(Tela_Raiz As UIElement, Tela_Pai As Object, Exibir_Espera As Boolean, Tela_Em_Si As UIElement)
            _Tela_Raiz = Tela_Raiz
            _Tela_Pai = Tela_Pai
            _Exibir_Espera = Exibir_Espera
            _Tela_Em_Si = Tela_Em_Si
        End Sub

        ''' <summary>The row saved (the price table) and the search field of the screen, searched again at the end.</summary>
        Public Sub Configura_Busca_Linha_Busca(Linha As Object, Busca As JaltaRioTextBox)
            _Linha = Linha
            _Busca = Busca
        End Sub

        ''' <summary>
        ''' Releases the configured price table to every registered employee that has no release of it yet.
        ''' </summary>
        Public Async Sub Sincroniza_Acessar_Todos_Funcionarios()
            Dim Tabela = TryCast(_Linha, Tabelas_Preco)
            Dim Espera As Espera_Circular = Nothing
            If _Exibir_Espera AndAlso _Tela_Raiz IsNot Nothing Then Espera = Espera_Circular.Mostrar(_Tela_Raiz, True, "Liberando a tabela para os funcionários...")
            Try
                If Tabela Is Nothing Then Throw New InvalidOperationException("Nenhuma tabela de preço informada para liberar aos funcionários.")
                Dim Ordem = Tabela.Ordem
                Dim Nome = Tabela.Nome
                Await Task.Run(Sub() Liberar_Tabela_Todos_Funcionarios(Ordem, Nome))
            Catch ex As Exception
                Dialogo.Exibir_Erro(ex, _Tela_Raiz, _Tela_Em_Si, _Tela_Pai)
            Finally
                If Espera IsNot Nothing Then Espera.Fechar()
                If _Busca IsNot Nothing Then _Busca.Pesquisar()
                RaiseEvent Tela_Sincronizacao_Concluida()
            End Try
        End Sub

        Private Shared Sub Liberar_Tabela_Todos_Funcionarios(Ordem_Tabela As Integer, Nome_Tabela As String)
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Contexto.Database.ExecuteSqlCommand(
                    "INSERT INTO View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco (Ordem, Inativo, Nome, Ordem_Funcionario, Remarcar_Preco) " &
                    "SELECT @Ordem, 0, @Nome, F.Ordem, 0 FROM Funcionarios F " &
                    "WHERE NOT EXISTS (SELECT 1 FROM View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco V WHERE V.Ordem = @Ordem AND V.Ordem_Funcionario = F.Ordem)",
                    New SqlParameter("@Ordem", Ordem_Tabela), New SqlParameter("@Nome", If(Nome_Tabela, "")))
            End Using
        End Sub

    End Class

End Namespace

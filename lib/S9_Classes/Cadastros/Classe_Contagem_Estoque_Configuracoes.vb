Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>The settings of the stock count kept per branch and user (its settings screen).</summary>
Public Class Classe_Contagem_Estoque_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public Const Nome_Tela As String = "CONFIGURACOES_CONTAGEM_ESTOQUE"

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ordem_De(Ambiente.Filial_Atual.Instancia),
                   Ordem_De(Ambiente.Usuario_Atual.Instancia), Nome_Tela, "", True)
    End Sub

    ''' <summary>Whether the products' picture is shown while counting.</summary>
    Public Property MOSTRAR_FOTO_PRODUTO As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Reads the stored settings again.</summary>
    Public Overloads Sub Pesquisar(Texto As String)
        Cancela_Alteracoes()
    End Sub

    ''' <summary>Drops the settings changed and not written.</summary>
    Public Overrides Sub Cancela_Alteracoes()
        For Each Entrada In Contexto_Lista.ChangeTracker.Entries(Of Configuracoes_Filtros)().ToList()
            If Entrada.State = Data.Entity.EntityState.Added Then
                Lista.Remove(Entrada.Entity)
            ElseIf Entrada.State = Data.Entity.EntityState.Modified Then
                Entrada.Reload()
            End If
        Next
        Envia_Propriedade_Alterada("")
    End Sub

    ''' <summary>Writes the settings; Recarregar reads them again afterwards.</summary>
    Public Sub Salvar_Configuracoes(Recarregar As Boolean)
        Gravar_Lista_Sync()
        If Recarregar Then Carregar_Campos()
    End Sub

End Class

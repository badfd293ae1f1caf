Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Report of the plan of accounts: every account of the third level, grouped by its first and
''' second levels, in code order.
''' </summary>
Public Class Classe_Plano_Contas_Relatorio
    Inherits S9Classe_Dados(Of Plano_Contas3)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return Contexto_Pesquisa.Set(Of Plano_Contas3)().
            OrderBy(Function(P) P.Codigo_Plano_Contas1).ThenBy(Function(P) P.Codigo_Plano_Contas2).ThenBy(Function(P) P.Codigo)
    End Function

    ''' <summary>Reads the accounts (Lista); Pesquisa_Concluida follows.</summary>
    Public Sub Pesquisar_Plano_Contas()
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, False, True)
    End Sub

    ''' <summary>The layout: one group per first and second level, the accounts of the third.</summary>
    Public Function Modelo() As Modelo_Relatorio
        Dim Layout As New Modelo_Relatorio("Plano de Contas") With {
            .Campo_Grupo = "Codigo_Plano_Contas1+Nome_Plano_Contas1+Codigo_Plano_Contas2+Nome_Plano_Contas2"}
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Nome").Coluna("Inativo", "Inativo")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Return Layout
    End Function

    ''' <summary>Opens the report of the accounts read by Pesquisar_Plano_Contas.</summary>
    Public Sub Abrir_Relatorio()
        Relatorio.Abrir(Lista, Modelo())
    End Sub

End Class

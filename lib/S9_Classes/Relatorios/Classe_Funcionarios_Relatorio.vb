Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the employees: all of them, or the one chosen in Detalhe_Funcionario, the sellers,
''' technicians and active ones as the screen's boxes ask, by name, code or nickname, of the branch
''' chosen in Detalhe_Filial (all when none; printed in the header).
''' </summary>
Public Class Classe_Funcionarios_Relatorio
    Inherits S9Classe_Dados(Of Funcionarios)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public ReadOnly Property Detalhe_Funcionario As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The screen's boxes of sellers, technicians and active ones: 0 all, 1 only those that are, 2 only those that are not.</summary>
    Public Property Vendedores As Integer
    Public Property Tecnicos As Integer
    Public Property Ativos As Integer
    ''' <summary>0: by name; 1: by code; 2: by nickname.</summary>
    Public Property Ordem As Integer

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return Escolher(Contexto_Pesquisa.Set(Of Funcionarios)(), Contexto_Pesquisa.Set(Of Funcionarios_Filiais)(), CInt(If(Detalhe_Funcionario.Valor_Salvar, 0)),
                        CInt(If(Detalhe_Filial.Valor_Salvar, 0)), Vendedores, Tecnicos, Ativos, Ordem)
    End Function

    ''' <summary>
    ''' The employees of the filters (Ordem_Funcionario, Filial 0: all), in the order chosen. The employees of a branch are
    ''' those who may log into it (Classe_Filial.Acesso_Permitido): a superuser; else one not restricted from it
    ''' (Funcionarios_Filiais not Permitido) who may use every branch (Filial_Todas) or is allowed this one.
    ''' </summary>
    Public Shared Function Escolher(Linhas As IQueryable(Of Funcionarios), Filiais As IQueryable(Of Funcionarios_Filiais), Ordem_Funcionario As Integer, Filial As Integer,
                                    Vendedor As Integer, Tecnico As Integer, Ativo As Integer, Ordem As Integer) As IQueryable(Of Funcionarios)
        Dim Consulta = Linhas.
            Where(Function(F) (Ordem_Funcionario = 0 OrElse F.Ordem = Ordem_Funcionario) AndAlso
                              (Filial = 0 OrElse F.Superusuario OrElse
                               (Not Filiais.Any(Function(R) R.Ordem_Funcionario = F.Ordem AndAlso R.Ordem_Filial = Filial AndAlso Not R.Permitido) AndAlso
                                (F.Filial_Todas OrElse Filiais.Any(Function(R) R.Ordem_Funcionario = F.Ordem AndAlso R.Ordem_Filial = Filial AndAlso R.Permitido)))) AndAlso
                              (Vendedor = 0 OrElse F.Vendedor = (Vendedor = 1)) AndAlso
                              (Tecnico = 0 OrElse F.Tecnico = (Tecnico = 1)) AndAlso
                              (Ativo = 0 OrElse F.Inativo = (Ativo = 2)))
        Select Case Ordem
            Case 1 : Return Consulta.OrderBy(Function(F) F.Codigo)
            Case 2 : Return Consulta.OrderBy(Function(F) F.Apelido)
            Case Else : Return Consulta.OrderBy(Function(F) F.Nome)
        End Select
    End Function

    ''' <summary>Reads the employees of the filters (Lista).</summary>
    Public Sub Pesquisar_Funcionarios()
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, False, True)
    End Sub

    Public Function Modelo() As Modelo_Relatorio
        Dim Layout As New Modelo_Relatorio("Relatório de Funcionários")
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Nome").Coluna("Apelido", "Apelido").Coluna("Cargo", "Cargo").
            Coluna("Cidade", "Cidade").Coluna("Estado", "UF").Coluna("Vendedor", "Vendedor").Coluna("Tecnico", "Técnico").Coluna("Inativo", "Inativo")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Funcionário", Detalhe_Funcionario.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Return Layout
    End Function

    ''' <summary>Opens the report of the employees read by Pesquisar_Funcionarios.</summary>
    Public Sub Abrir_Relatorios()
        Relatorio.Abrir(Lista, Modelo())
    End Sub

End Class

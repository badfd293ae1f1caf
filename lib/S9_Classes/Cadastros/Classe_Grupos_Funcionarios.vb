Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>The groups of employees (table Grupos_Funcionarios), listed by name for the screens that address them.</summary>
Public Class Classe_Grupos_Funcionarios
    Inherits S9Classe_Dados(Of Grupos_Funcionarios)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return Contexto_Pesquisa.Set(Of Grupos_Funcionarios)().OrderBy(Function(G) G.Nome)
    End Function

    ''' <summary>Writes the group (the employee groups register, Tela_Grupos_Funcionarios): its name is required.</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha Is Nothing OrElse String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Nome", "Informe o nome do grupo.")
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>The members of the group edited (Lista_Funcionarios: their keys, as the appointments by group read them).</summary>
    Public Function Membros() As List(Of Funcionarios)
        Dim Ordens = Classe_Compromissos.Ordens_Da_Lista(If(Linha Is Nothing, "", Linha.Lista_Funcionarios))
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of Funcionarios)().AsNoTracking().Where(Function(F) Ordens.Contains(F.Ordem)).OrderBy(Function(F) F.Apelido).ToList()
        End Using
    End Function

    ''' <summary>Lists every group, by name.</summary>
    Public Sub Pesquisar_Todos()
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, True, True)
    End Sub

End Class

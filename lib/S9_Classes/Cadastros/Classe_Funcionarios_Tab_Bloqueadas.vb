Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The price tables of an employee (his rows of View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco, the rows the movements
''' read to know the tables released to him): the tab of the employees register lists them, its changes are kept in
''' Contexto_Lista and written with the employee.
''' </summary>
Public Class Classe_Funcionarios_Tab_Bloqueadas
    Inherits S9Classe_Dados(Of View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco)

    Private _Ordem_Funcionario As Integer = -1

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Inicia_Lista_Nao_Editavel(Of View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco)()
    End Sub

    ''' <summary>The employee whose tables are listed (-1: none read).</summary>
    Public ReadOnly Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
    End Property

    ''' <summary>Reads the tables of the employee, by order.</summary>
    Public Overloads Sub Pesquisar(Ordem_Funcionario As Integer)
        _Ordem_Funcionario = Ordem_Funcionario
        Contexto_Lista = Nothing
        Executa_Pesquisa(Contexto_Lista.Set(Of View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco)().Where(Function(T) T.Ordem_Funcionario = Ordem_Funcionario).OrderBy(Function(T) T.Ordem), 1)
    End Sub

    ''' <summary>The price tables of the system (for the names and the order of the tab).</summary>
    Public Function Tabelas() As List(Of Tabelas_Preco)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of Tabelas_Preco)().AsNoTracking().Where(Function(T) T.Ordem > 0).OrderBy(Function(T) T.Ordem).ToList()
        End Using
    End Function

End Class

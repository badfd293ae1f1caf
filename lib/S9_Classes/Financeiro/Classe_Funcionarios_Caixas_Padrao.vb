Imports System.Data.Entity
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The default cash register of an employee in a branch (table Funcionarios_Caixas_Padrao) and whether the employee
''' may change it (Permite_Alterar).
''' </summary>
Public Class Classe_Funcionarios_Caixas_Padrao
    Inherits S9Classe_Dados(Of Funcionarios_Caixas_Padrao)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>
    ''' Reads the default register of the employee in the branch (that register only, when Ordem_Caixa is given).
    ''' False when there is none; Linha is then a blank row with no register that lets the employee change it.
    ''' </summary>
    Public Overloads Function Acha1(Ordem_Funcionario As Integer, Ordem_Filial As Integer, Optional Ordem_Caixa As Integer = 0) As Boolean
        Dim Achou = MyBase.Acha1(Function(P) P.Ordem_Funcionario = Ordem_Funcionario AndAlso P.Ordem_Filial = Ordem_Filial AndAlso
                                             (Ordem_Caixa = 0 OrElse P.Ordem_Caixa = Ordem_Caixa), Nothing, True)
        If Not Achou Then Linha = New Funcionarios_Caixas_Padrao With {.Ordem_Funcionario = Ordem_Funcionario, .Ordem_Filial = Ordem_Filial, .Permite_Alterar = True}
        Return Achou
    End Function

#Region "Lista do cadastro de funcionários"
    ' The employees register lists one row per active branch (Lista_Caixas_Padrao, VIEW_Funcionarios_Caixas_Padrao with
    ' the branch and the register chosen) and writes the changes of the rows read in Contexto_Lista.

    Private _Ordem_Funcionario As Integer = -1
    Private _Permite_Alterar As Boolean

    ''' <summary>The employee whose registers Lista_Caixas_Padrao holds (-1: none read).</summary>
    Public ReadOnly Property Carregado_Para As Integer
        Get
            Return _Ordem_Funcionario
        End Get
    End Property

    ''' <summary>One row per active branch with the register chosen for the employee in it.</summary>
    Public ReadOnly Property Lista_Caixas_Padrao As New ObjectModel.ObservableCollection(Of VIEW_Funcionarios_Caixas_Padrao)

    ''' <summary>Whether the employee may change the register when he launches a movement (kept in every branch's row).</summary>
    Public Property Permite_Alterar As Boolean
        Get
            Return _Permite_Alterar
        End Get
        Set(value As Boolean)
            _Permite_Alterar = value
            For Each Linha_Caixa In Linhas_Lidas()
                Linha_Caixa.Permite_Alterar = value
            Next
            Envia_Propriedade_Alterada("Permite_Alterar")
        End Set
    End Property

    ''' <summary>Reads the employee's registers, one row per branch (none before the employee is written).</summary>
    Public Sub Carregar(Ordem_Funcionario As Integer)
        _Ordem_Funcionario = Ordem_Funcionario
        Lista_Caixas_Padrao.Clear()
        Contexto_Lista = Nothing
        Dim Gravadas = Contexto_Lista.Set(Of Funcionarios_Caixas_Padrao)().Where(Function(C) C.Ordem_Funcionario = Ordem_Funcionario).ToList()
        _Permite_Alterar = Gravadas.Any(Function(C) C.Permite_Alterar)
        Dim Lista_Filiais = Contexto_Lista.Set(Of Filiais)().AsNoTracking().Where(Function(F) Not F.Inativo).OrderBy(Function(F) F.Codigo).ToList()
        For Each Filial In Lista_Filiais
            Dim Ordem_Filial = Filial.Ordem
            Dim Caixa As New Detalhes_Sub_Tabela(Of Caixas)(Conexao, "Codigo", "Nome", "Ordem", 0, Function(C) C.Ordem_Filial = Ordem_Filial AndAlso Not C.Inativo)
            Dim Gravada = Gravadas.FirstOrDefault(Function(C) C.Ordem_Filial = Ordem_Filial)
            If Gravada IsNot Nothing AndAlso Gravada.Ordem_Caixa > 0 Then Caixa.Valor_Salvar = Gravada.Ordem_Caixa
            AddHandler Caixa.Valor_SalvarChanged, Sub() Define_Caixa(Ordem_Filial, Caixa.Valor_Salvar)
            Dim Filial_Detalhe As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem") With {.Somente_Leitura = True}
            Filial_Detalhe.Valor_Salvar = Ordem_Filial
            Lista_Caixas_Padrao.Add(New VIEW_Funcionarios_Caixas_Padrao With {.Ordem_Filial = Ordem_Filial, .Associacao_Filial = Filial_Detalhe, .Associacao_Caixa = Caixa})
        Next
        Envia_Propriedade_Alterada("Permite_Alterar")
    End Sub

    ''' <summary>The register of the branch chosen for the employee (0 or nothing: none).</summary>
    Private Sub Define_Caixa(Ordem_Filial As Integer, Valor As Object)
        Dim Ordem_Caixa = If(Valor Is Nothing OrElse Not IsNumeric(Valor), 0, CInt(Valor))
        Dim Linha_Caixa = Linhas_Lidas().FirstOrDefault(Function(C) C.Ordem_Filial = Ordem_Filial)
        If Linha_Caixa Is Nothing Then
            If Ordem_Caixa = 0 Then Exit Sub
            Linha_Caixa = New Funcionarios_Caixas_Padrao With {.Ordem_Filial = Ordem_Filial, .Ordem_Funcionario = _Ordem_Funcionario, .Permite_Alterar = _Permite_Alterar}
            Contexto_Lista.Set(Of Funcionarios_Caixas_Padrao)().Add(Linha_Caixa)
        End If
        Linha_Caixa.Ordem_Caixa = Ordem_Caixa
    End Sub

    Private Function Linhas_Lidas() As IEnumerable(Of Funcionarios_Caixas_Padrao)
        Return Contexto_Lista.ChangeTracker.Entries(Of Funcionarios_Caixas_Padrao)().Where(Function(E) E.State <> EntityState.Deleted).Select(Function(E) E.Entity).ToList()
    End Function

    ''' <summary>
    ''' The registers of the branch, each marked Permitido when the employee may use it: a register whose list of
    ''' employees allowed to move it is empty is open to all. Somente_Ativos leaves out the inactive registers.
    ''' </summary>
    Public Function Retorna_Caixas_Permitidos(Ordem_Funcionario As Integer, Ordem_Filial As Integer, Somente_Ativos As Boolean) As List(Of Classe_Codigo_Ordem)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Consulta = Contexto.Set(Of Caixas)().AsNoTracking().Where(Function(C) C.Ordem > 0 AndAlso C.Ordem_Filial = Ordem_Filial)
            If Somente_Ativos Then Consulta = Consulta.Where(Function(C) Not C.Inativo)
            Dim Lista_Caixas = Consulta.OrderBy(Function(C) C.Codigo).ToList()
            Dim Ordens = Lista_Caixas.Select(Function(C) C.Ordem).ToList()
            Dim Restricoes = Contexto.Set(Of View_Caixas_Funcionarios_Movimento)().AsNoTracking().Where(Function(R) Ordens.Contains(R.Ordem_Caixa)).
                Select(Function(R) New With {R.Ordem_Caixa, R.Ordem_Funcionario}).ToList()
            Return Lista_Caixas.Select(Function(C) New Classe_Codigo_Ordem With {
                .Codigo = C.Codigo, .Ordem = C.Ordem, .Nome = C.Nome,
                .Permitido = Not Restricoes.Any(Function(R) R.Ordem_Caixa = C.Ordem) OrElse Restricoes.Any(Function(R) R.Ordem_Caixa = C.Ordem AndAlso R.Ordem_Funcionario = Ordem_Funcionario)}).ToList()
        End Using
    End Function

    ''' <summary>Writes the registers chosen for the employee (a new employee gets his Ordem here).</summary>
    Public Sub Gravar(Ordem_Funcionario As Integer)
        If Contexto_Lista.ChangeTracker.Entries(Of Funcionarios_Caixas_Padrao)().Count = 0 Then Exit Sub
        For Each Linha_Caixa In Linhas_Lidas()
            Linha_Caixa.Ordem_Funcionario = Ordem_Funcionario
        Next
        Gravar_Lista()
        _Ordem_Funcionario = Ordem_Funcionario
    End Sub
#End Region

End Class

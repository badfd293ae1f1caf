Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The goals of the employees within one sales goal (table View_Meta_Funcionarios): Pesquisar
''' lists those of a goal (Lista, Lista_Sync; a row taken from the list is deleted by
''' Gravar_Lista_Sync), Nova_Linha starts one, Gravar_Linha checks and writes it; the employee is
''' chosen by Detalhe_Funcionario.
''' </summary>
Public Class Classe_Meta_Funcionarios
    Inherits S9Classe_Dados(Of View_Meta_Funcionarios)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Inicia_Lista_Editavel()
    End Sub

    ''' <summary>The list the screen shows (the employee goals of the goal read).</summary>
    Public ReadOnly Property Lista_Sync As IList
        Get
            Return Lista
        End Get
    End Property

    ''' <summary>Lists the employee goals of the sales goal Ordem_Meta, by employee code.</summary>
    Public Overloads Sub Pesquisar(Ordem_Meta As Integer)
        Cancela_Alteracoes()
        Inicia_Lista_Editavel()
        For Each Meta In Contexto_Lista.Set(Of View_Meta_Funcionarios)().Where(Function(M) M.Ordem_Meta = Ordem_Meta).OrderBy(Function(M) M.Codigo).ToList()
            Lista.Add(Meta)
        Next
        Envia_Propriedade_Alterada("Lista_Sync")
    End Sub

    ''' <summary>A new employee goal of the sales goal Ordem_Meta, with no employee chosen.</summary>
    Public Overloads Sub Nova_Linha(Ordem_Meta As Integer)
        MyBase.Nova_Linha()
        Linha.Ordem_Meta = Ordem_Meta
        Detalhe_Funcionario.Inicializar()
    End Sub

    ''' <summary>
    ''' Writes the employee goal; a new one shows at once in the list (its copy there as stored, as Pesquisar reads it).
    ''' Throws Campo_Obrigatorio_Branco without an employee, Campo_Incorreto
    ''' for a goal not above zero or an employee who already has a goal in this sales goal.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        Dim Ordem_Funcionario = CInt(If(Detalhe_Funcionario.Valor_Salvar, 0))
        If Ordem_Funcionario = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Funcionário")
        If Linha.Meta <= 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Meta", "A meta deve ser maior que zero.")

        Dim Ordem_Meta = Linha.Ordem_Meta
        Dim Ordem_Atual = Linha.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            If Contexto.Set(Of View_Meta_Funcionarios)().Any(Function(M) M.Ordem_Meta = Ordem_Meta AndAlso M.Ordem_Funcionario = Ordem_Funcionario AndAlso M.Ordem <> Ordem_Atual) Then
                Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Funcionário", "Este funcionário já tem meta nesta meta de vendas.")
            End If
        End Using

        Linha.Ordem_Funcionario = Ordem_Funcionario
        If Detalhe_Funcionario.Valor_Chave IsNot Nothing Then Linha.Codigo = CStr(Detalhe_Funcionario.Valor_Chave)
        If Detalhe_Funcionario.Valor_Detalhe IsNot Nothing Then Linha.Apelido = CStr(Detalhe_Funcionario.Valor_Detalhe)
        Dim Nova = Linha_Nova
        MyBase.Gravar_Linha()
        If Not Nova Then Exit Sub
        Dim Gravada As New View_Meta_Funcionarios
        JaltaRio_Funcoes.Objetos.Transfere_Dados(Linha, Gravada)
        Contexto_Lista.Set(Of View_Meta_Funcionarios)().Attach(Gravada)
        Lista.Add(Gravada)
    End Sub

    ''' <summary>
    ''' Reads the employee goal found with its employee (Carregar_Funcionario). The screen looks up the goal the employee
    ''' typed already has: when there is none, the goal being edited stays.
    ''' </summary>
    Public Overrides Function Acha1(Condicao As Linq.Expressions.Expression(Of Func(Of View_Meta_Funcionarios, Boolean)), Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        If Linha IsNot Nothing AndAlso Not Contexto_Linha.Set(Of View_Meta_Funcionarios)().Any(Condicao) Then Return False
        If Not MyBase.Acha1(Condicao, Incluir, Novo_Contexto) Then Return False
        Carregar_Funcionario()
        Return True
    End Function

    ''' <summary>Reads the employee goal's employee into Detalhe_Funcionario.</summary>
    Public Sub Carregar_Funcionario()
        Detalhe_Funcionario.Valor_Salvar = If(Linha Is Nothing OrElse Linha.Ordem_Funcionario = 0, Nothing, CObj(Linha.Ordem_Funcionario))
    End Sub

    Private _Detalhe_Funcionario As Detalhes_Sub_Tabela(Of Funcionarios)

    ''' <summary>The employee (an active seller) of the goal.</summary>
    Public ReadOnly Property Detalhe_Funcionario As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            If _Detalhe_Funcionario Is Nothing Then _Detalhe_Funcionario = New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem", 0, Function(F) F.Vendedor AndAlso Not F.Inativo)
            Return _Detalhe_Funcionario
        End Get
    End Property

End Class

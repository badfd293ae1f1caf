Imports System.Data.Entity
Imports System.Linq.Expressions
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The controller of a small finance register keyed by Ordem with a Codigo and a Nome (plans of accounts,
''' cost centres): finds a row by code or by Ordem, proposes the next free code, tells repeated codes and names,
''' and searches by code or name for the simple search screen.
''' </summary>
Public MustInherit Class Classe_Financeiro_Cadastro_Base(Of T As {Class, New})
    Inherits S9Classe_Dados(Of T)
    Implements IClasse_Dados_Busca_Simples

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The rows this controller works on (all of the table unless a register narrows it).</summary>
    Protected Overridable Function Linhas(Contexto As S9DbContext) As IQueryable(Of T)
        Return Contexto.Set(Of T)()
    End Function

    ''' <summary>The rows whose codes a new code must not repeat, read by the repeated-code and repeated-name checks too (those of Linhas unless a register says otherwise).</summary>
    Protected Overridable Function Linhas_Codigos(Contexto As S9DbContext) As IQueryable(Of T)
        Return Linhas(Contexto)
    End Function

    Private Shared Function Igual(Campo As String, Valor As Object) As Expression(Of Func(Of T, Boolean))
        Dim Propriedade = GetType(T).GetProperty(Campo)
        Dim Tipo = If(Nullable.GetUnderlyingType(Propriedade.PropertyType), Propriedade.PropertyType)
        Dim Convertido As Object = If(Tipo Is GetType(String), CStr(Valor).Trim(), Convert.ChangeType(Valor, Tipo))
        Dim P = Expression.Parameter(GetType(T), "L")
        ' The value held in a field, as a captured variable is, so that Entity Framework sends it as a parameter.
        Dim Caixa = Activator.CreateInstance(GetType(Runtime.CompilerServices.StrongBox(Of )).MakeGenericType(Tipo), Convertido)
        Return Expression.Lambda(Of Func(Of T, Boolean))(
            Expression.Equal(Expression.Property(P, Propriedade), Expression.Convert(Expression.Field(Expression.Constant(Caixa), "Value"), Propriedade.PropertyType)), P)
    End Function

    Private Function Valor_Campo(Linha As T, Campo As String) As Object
        Return GetType(T).GetProperty(Campo).GetValue(Linha, Nothing)
    End Function

    ''' <summary>
    ''' Reads into Linha the row whose code is Valor_Localizar (whose Ordem, with Usar_Ordem). False when there is none.
    ''' </summary>
    Public Overloads Function Acha1(Valor_Localizar As Object, Usar_Ordem As Boolean) As Boolean
        If Valor_Localizar Is Nothing OrElse CStr(Valor_Localizar).Trim() = "" Then Return False
        If Usar_Ordem AndAlso Not IsNumeric(Valor_Localizar) Then Return False
        Return Acha1_Codigo(Igual(If(Usar_Ordem, "Ordem", "Codigo"), Valor_Localizar), Nothing, True)
    End Function

    ''' <summary>As Acha1(Valor, Usar_Ordem); Volta_Primeira_Aba is the screen's concern.</summary>
    Public Overloads Function Acha1(Valor As Object, Volta_Primeira_Aba As Boolean, Usar_Ordem As Boolean) As Boolean
        Return Acha1(Valor, Usar_Ordem)
    End Function

    ''' <summary>
    ''' The next free numeric code of Campo (the greatest plus one; past Maximo, the lowest free one), written
    ''' into the current row when there is one. Por_Filial counts only the rows of branch Ordem_Filial
    ''' (field Campo_Filial). Raises an exception when every code up to Maximo is taken.
    ''' </summary>
    Public Function Proximo_Codigo(Optional Maximo As Long = 0, Optional Campo As String = "Codigo", Optional Por_Filial As Boolean = False,
                                   Optional Ordem_Filial As Integer = 0, Optional Campo_Filial As String = "Ordem_Filial",
                                   Optional Prefixo As String = "", Optional Preencher_Zeros As Boolean = False) As Long
        Dim Usados As New HashSet(Of Long)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Consulta As IQueryable(Of T) = Linhas_Codigos(Contexto)
            If Por_Filial Then Consulta = Consulta.Where(Igual(Campo_Filial, Ordem_Filial))
            For Each Linha_Lida In Consulta.AsNoTracking().ToList()
                Dim Valor = Valor_Campo(Linha_Lida, Campo)
                If Valor IsNot Nothing AndAlso IsNumeric(Valor) Then Usados.Add(CLng(Valor))
            Next
        End Using

        Dim Codigo As Long = If(Usados.Count = 0, 1, Usados.Max() + 1)
        If Maximo > 0 AndAlso Codigo > Maximo Then
            Codigo = 1
            While Usados.Contains(Codigo)
                Codigo += 1
            End While
            If Codigo > Maximo Then Throw New InvalidOperationException("Não há mais códigos livres (máximo " & Maximo & ").")
        End If

        If Linha IsNot Nothing Then
            Dim Propriedade = GetType(T).GetProperty(Campo)
            If Propriedade.PropertyType Is GetType(String) Then
                Propriedade.SetValue(Linha, If(Preencher_Zeros AndAlso Maximo > 0, Codigo.ToString().PadLeft(Maximo.ToString().Length, "0"c), Codigo.ToString()), Nothing)
            Else
                Propriedade.SetValue(Linha, Convert.ChangeType(Codigo, If(Nullable.GetUnderlyingType(Propriedade.PropertyType), Propriedade.PropertyType)), Nothing)
            End If
        End If
        Return Codigo
    End Function

    Private Function Outra_Linha(Campo As String, Valor As Object) As T
        Dim Ordem_Atual As Integer = If(Linha Is Nothing, 0, CInt(Valor_Campo(Linha, "Ordem")))
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Linhas_Codigos(Contexto).AsNoTracking().Where(Igual(Campo, Valor)).ToList().
                FirstOrDefault(Function(L) CInt(Valor_Campo(L, "Ordem")) <> Ordem_Atual)
        End Using
    End Function

    ''' <summary>
    ''' Raises Campo_Obrigatorio_Branco for the first field of the row its register requires that is blank: the code, the
    ''' name, and those a register adds.
    ''' </summary>
    Protected Overridable Sub Validar_Obrigatorios()
        If String.IsNullOrWhiteSpace(CStr(Valor_Campo(Linha, "Codigo"))) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Código")
        If String.IsNullOrWhiteSpace(CStr(Valor_Campo(Linha, "Nome"))) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Nome")
    End Sub

    ''' <summary>Checks the row (Validar_Obrigatorios) and writes it.</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha IsNot Nothing Then Validar_Obrigatorios()
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>True when a row other than the current one has the code Codigo.</summary>
    Public Function Busca_Codigo_Repitido(Codigo As Object) As Boolean
        If Codigo Is Nothing OrElse CStr(Codigo).Trim() = "" Then Return False
        Return Outra_Linha("Codigo", CStr(Codigo).Trim()) IsNot Nothing
    End Function

    ''' <summary>The name of a row other than the current one with the code Codigo, or "" when no other row has it.</summary>
    Protected Function Nome_Codigo_Repetido(Codigo As Object) As String
        If Codigo Is Nothing OrElse CStr(Codigo).Trim() = "" Then Return ""
        Dim Outra = Outra_Linha("Codigo", CStr(Codigo).Trim())
        If Outra Is Nothing Then Return ""
        Dim Nome = CStr(If(Valor_Campo(Outra, "Nome"), "")).Trim()
        Return If(Nome = "", CStr(Codigo).Trim(), Nome)
    End Function

    ''' <summary>As Busca_Codigo_Repitido.</summary>
    Public Function Busca_Codigo_Repetido(Codigo As Object) As Boolean
        Return Busca_Codigo_Repitido(Codigo)
    End Function

    ''' <summary>The code of another row named Nome, or 0 when no other row has that name.</summary>
    Public Function Busca_Nome_Repetido(Nome As String) As Long
        If String.IsNullOrWhiteSpace(Nome) Then Return 0
        Dim Outra = Outra_Linha("Nome", Nome.Trim())
        If Outra Is Nothing Then Return 0
        Dim Codigo = Valor_Campo(Outra, "Codigo")
        Return If(IsNumeric(Codigo), CLng(Codigo), CLng(Valor_Campo(Outra, "Ordem")))
    End Function

    ''' <summary>
    ''' Lists the rows whose name contains Texto or whose code is Texto (all of them for an empty text), by code.
    ''' </summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        Executa_Pesquisa(Filtrar(Filtros_Busca(Linhas(Contexto_Lista), Contexto_Lista), Texto), 1)
    End Sub

    ''' <summary>The rows the search screen's own filters leave (all of them unless a register has such filters).</summary>
    Protected Overridable Function Filtros_Busca(Consulta As IQueryable(Of T), Contexto As S9DbContext) As IQueryable(Of T)
        Return Consulta
    End Function

    ''' <summary>The rows of the query whose name contains Texto or whose code is Texto, ordered by code.</summary>
    Protected Shared Function Filtrar(Consulta As IQueryable(Of T), Texto As String) As IQueryable(Of T)
        Dim P = Expression.Parameter(GetType(T), "L")
        Dim Codigo = Expression.Property(P, "Codigo")
        If Not String.IsNullOrWhiteSpace(Texto) Then
            Dim Nome = Expression.Property(P, "Nome")
            ' The text held in a field, as a captured variable is, so that Entity Framework sends it as a parameter.
            Dim Procurado = Expression.Field(Expression.Constant(New Runtime.CompilerServices.StrongBox(Of String)(Texto.Trim())), "Value")
            Dim Contem = Expression.Call(Nome, GetType(String).GetMethod("Contains", {GetType(String)}), Procurado)
            Dim Condicao As Expression = Contem
            If Codigo.Type Is GetType(String) Then
                Condicao = Expression.OrElse(Contem, Expression.Equal(Codigo, Procurado))
            End If
            Consulta = Consulta.Where(Expression.Lambda(Of Func(Of T, Boolean))(Condicao, P))
        End If
        Return Consulta.Provider.CreateQuery(Of T)(Expression.Call(GetType(Queryable), "OrderBy", {GetType(T), Codigo.Type}, Consulta.Expression, Expression.Quote(Expression.Lambda(Codigo, P))))
    End Function

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return Filtrar(Filtros_Busca(Linhas(Contexto_Pesquisa), Contexto_Pesquisa), "")
    End Function

End Class

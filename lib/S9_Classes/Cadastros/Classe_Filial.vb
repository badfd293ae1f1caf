Imports System.Data.Entity
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Controller of the branches (table Filiais): the branch parameters screen's row and its searches,
''' the holidays (Controlador_Feriados) and the state registrations as tax substitute
''' (Controlador_IE_Substituto) of the branch, the cities of its address and of its accountant, and
''' whether an employee may log into a branch (Verifica_Acesso_Logar_Filial).
''' </summary>
Public Class Classe_Filial
    Inherits S9Classe_Dados(Of Filiais)
    Implements IClasse_Dados_Busca_Simples

    Private _Texto_Pesquisa As String = ""

    ''' <summary>FoiCriadoPelaClasseBase: made by another controller (to read a branch), not by a screen.</summary>
    Public Sub New(Optional FoiCriadoPelaClasseBase As Boolean = False)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.FoiCriadoPelaClasseBase = FoiCriadoPelaClasseBase
    End Sub

    Public ReadOnly Property FoiCriadoPelaClasseBase As Boolean

    ''' <summary>The logo of the branch was changed on the screen (saving is then needed).</summary>
    Public Property Mudou_Foto As Boolean

#Region "Pesquisa"
    ''' <summary>Searches the branches whose name or code holds the text, in code order.</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto_Pesquisa = If(Texto, "").Trim()
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Consulta = Contexto_Pesquisa.Set(Of Filiais)().AsQueryable()
        Dim Texto = _Texto_Pesquisa
        If Texto <> "" Then Consulta = Consulta.Where(Function(F) F.Nome.Contains(Texto) OrElse F.Codigo = Texto)
        Return Consulta.OrderBy(Function(F) F.Codigo.Length).ThenBy(Function(F) F.Codigo)
    End Function
#End Region

#Region "Linha"
    ''' <summary>Reads the branch of code Valor (of key Valor with Usar_Ordem), with its holidays and registrations.</summary>
    Public Overloads Function Acha1(Valor As Object, Usar_Ordem As Boolean) As Boolean
        If Valor Is Nothing OrElse Not IsNumeric(Valor) Then Return False
        Dim Achou As Boolean
        If Usar_Ordem Then
            Dim Ordem = CInt(Valor)
            Achou = Acha1(Function(F) F.Ordem = Ordem, Nothing, True)
        Else
            Dim Codigo = CLng(Valor).ToString()
            Achou = Acha1_Codigo(Function(F) F.Codigo = Codigo, Nothing, True)
        End If
        If Achou Then Carregar_Detalhes()
        Return Achou
    End Function

    ''' <summary>Reads the branch of code Codigo.</summary>
    Public Overloads Function Acha1(Codigo As Integer) As Boolean
        Return Acha1(Codigo, False)
    End Function

    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Mudou_Foto = False
        Carregar_Detalhes()
    End Sub

    Private Sub Carregar_Detalhes()
        Mudou_Foto = False
        Detalhe_Cli_For.Valor_Salvar = If(Linha.Ordem_Cli_For = 0, Nothing, CObj(Linha.Ordem_Cli_For))
        Controlador_Feriados.Pesquisar(Linha.Ordem)
        Controlador_IE_Substituto.Pesquisar(Linha.Ordem)
        Detalhe_Operacao_Estadual.Valor_Salvar = If(Linha.Ordem_Operacao_Estadual = 0, Nothing, CObj(Linha.Ordem_Operacao_Estadual))
        Detalhe_Funcionario_Compra.Valor_Salvar = If(Linha.Ordem_Funcionario_Compra = 0, Nothing, CObj(Linha.Ordem_Funcionario_Compra))
        Controlador_Certificados.Pesquisar(Linha.Ordem)
    End Sub

    ''' <summary>The code and name of another branch with the code Codigo ("" when none).</summary>
    Public Function Busca_Codigo_Repetido(Codigo As Object) As String
        Dim Texto = Convert.ToString(Codigo).Trim()
        If Texto = "" Then Return ""
        Dim Ordem_Atual = If(Linha Is Nothing, 0, Linha.Ordem)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Outra = Contexto.Set(Of Filiais)().AsNoTracking().FirstOrDefault(Function(F) F.Codigo = Texto AndAlso F.Ordem <> Ordem_Atual)
            Return If(Outra Is Nothing, "", Outra.Codigo & " - " & Outra.Nome)
        End Using
    End Function

    ''' <summary>
    ''' Writes the branch. Throws Campo_Obrigatorio_Branco without
    ''' code or name and Campo_Incorreto for a code another branch has.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        If String.IsNullOrWhiteSpace(Linha.Codigo) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Código")
        If String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Nome")
        Dim Repetida = Busca_Codigo_Repetido(Linha.Codigo)
        If Repetida <> "" Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Código", "O código já está em uso pela filial " & Repetida & ".")
        Linha.Ordem_Cli_For = CInt(If(Detalhe_Cli_For.Valor_Salvar, 0))
        Linha.Ordem_Operacao_Estadual = CInt(Val(If(Detalhe_Operacao_Estadual.Valor_Salvar, 0)))
        Linha.Ordem_Funcionario_Compra = CInt(Val(If(Detalhe_Funcionario_Compra.Valor_Salvar, 0)))
        MyBase.Gravar_Linha()
        Mudou_Foto = False
        If Controlador_Certificados.Ordem_Filial = Linha.Ordem OrElse Controlador_Certificados.Ordem_Filial = 0 Then Controlador_Certificados.Gravar(Linha.Ordem)
    End Sub
#End Region

    ''' <summary>
    ''' Writes the branch (Gravar_Linha); Atualizar_Filial_Atual: when it is the branch the program works for, the
    ''' program's copy of it is replaced by the row written.
    ''' </summary>
    Public Overloads Sub Gravar_Linha(Atualizar_Filial_Atual As Boolean)
        Gravar_Linha()
        If Not Atualizar_Filial_Atual Then Exit Sub
        Dim Atual = TryCast(Ambiente.Filial_Atual.Instancia, Filiais)
        If Atual IsNot Nothing AndAlso Atual.Ordem = Linha.Ordem Then Ambiente.Filial_Atual.Instancia = Linha
    End Sub

    ''' <summary>Opens today for the branch of the row (it works only on open days); nothing when today is open already.</summary>
    Public Sub Abrir_Dia_Para_Filial()
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Exit Sub
        Dim Ordem_Filial = Linha.Ordem, Hoje = Date.Today
        Using Dias As New Classe_Abrir_Fechar_Dias
            If Dias.Contexto_Lista.Set(Of View_Dias_Abertos)().Any(Function(D) D.Ordem_Filial = Ordem_Filial AndAlso D.Dia_Aberto = Hoje) Then Exit Sub
            Dias.Linha.Ordem_Filial = Ordem_Filial
            Dias.Linha.Dia_Aberto = Hoje
            Dias.Gravar_Linha()
        End Using
    End Sub

    Private _Detalhe_Operacao_Estadual As Detalhes_Sub_Tabela(Of Operacoes)
    Private _Detalhe_Funcionario_Compra As Detalhes_Sub_Tabela(Of Funcionarios)
    Private _Controlador_Certificados As Classe_Certificados

    ''' <summary>The exit operation the branch uses for its sales within the state (Ordem_Operacao_Estadual).</summary>
    Public ReadOnly Property Detalhe_Operacao_Estadual As Detalhes_Sub_Tabela(Of Operacoes)
        Get
            If _Detalhe_Operacao_Estadual Is Nothing Then _Detalhe_Operacao_Estadual = New Detalhes_Sub_Tabela(Of Operacoes)(Conexao, "Codigo", "Nome", "Ordem", 0, Function(O) O.Entrada_Saida = "S")
            Return _Detalhe_Operacao_Estadual
        End Get
    End Property

    ''' <summary>The employee the branch's purchases are made by (Ordem_Funcionario_Compra), active employees only.</summary>
    Public ReadOnly Property Detalhe_Funcionario_Compra As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            If _Detalhe_Funcionario_Compra Is Nothing Then _Detalhe_Funcionario_Compra = New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Nome", "Ordem", 0, Function(F) Not F.Inativo)
            Return _Detalhe_Funcionario_Compra
        End Get
    End Property

    ''' <summary>The digital certificates of the branch.</summary>
    Public ReadOnly Property Controlador_Certificados As Classe_Certificados
        Get
            If _Controlador_Certificados Is Nothing Then _Controlador_Certificados = New Classe_Certificados
            Return _Controlador_Certificados
        End Get
    End Property

#Region "Feriados e IE substituto"
    Private _Controlador_Feriados As Classe_Filial_Feriados
    Private _Controlador_IE_Substituto As Classe_Filial_IE_Substituto

    ''' <summary>The holidays of the branch.</summary>
    Public ReadOnly Property Controlador_Feriados As Classe_Filial_Feriados
        Get
            If _Controlador_Feriados Is Nothing Then _Controlador_Feriados = New Classe_Filial_Feriados
            Return _Controlador_Feriados
        End Get
    End Property

    ''' <summary>The state registrations of the branch as tax substitute, one per state.</summary>
    Public ReadOnly Property Controlador_IE_Substituto As Classe_Filial_IE_Substituto
        Get
            If _Controlador_IE_Substituto Is Nothing Then _Controlador_IE_Substituto = New Classe_Filial_IE_Substituto
            Return _Controlador_IE_Substituto
        End Get
    End Property

    ''' <summary>Lists the holidays of the branch again.</summary>
    Public Sub Pesquisar_Feriados()
        Controlador_Feriados.Pesquisar(If(Linha Is Nothing, 0, Linha.Ordem))
    End Sub
#End Region

#Region "Acesso"
    ''' <summary>
    ''' Whether the employee may log into the branch: never into an inactive branch; a superuser
    ''' always; never into a branch restricted to him; otherwise when he may use every branch
    ''' (Funcionarios.Filial_Todas) or the branch is among those allowed to him.
    ''' </summary>
    Public Shared Function Verifica_Acesso_Logar_Filial(Ordem_Filial As Integer, Ordem_Funcionario As Integer) As Boolean
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, False)
            Dim Filial = Contexto.Set(Of Filiais)().AsNoTracking().FirstOrDefault(Function(F) F.Ordem = Ordem_Filial)
            Dim Funcionario = Contexto.Set(Of Funcionarios)().AsNoTracking().FirstOrDefault(Function(F) F.Ordem = Ordem_Funcionario)
            If Filial Is Nothing OrElse Funcionario Is Nothing Then Return False
            Dim Regras = Contexto.Set(Of Funcionarios_Filiais)().AsNoTracking().Where(Function(F) F.Ordem_Funcionario = Ordem_Funcionario AndAlso F.Ordem_Filial = Ordem_Filial).ToList()
            Return Acesso_Permitido(Filial.Inativo, Funcionario.Superusuario, Funcionario.Filial_Todas, Regras.Any(Function(R) Not R.Permitido), Regras.Any(Function(R) R.Permitido))
        End Using
    End Function

    ''' <summary>The rule of Verifica_Acesso_Logar_Filial on the facts read.</summary>
    Public Shared Function Acesso_Permitido(Filial_Inativa As Boolean, Superusuario As Boolean, Todas_Filiais As Boolean, Restrita As Boolean, Permitida As Boolean) As Boolean
        If Filial_Inativa Then Return False
        If Superusuario Then Return True
        If Restrita Then Return False
        Return Todas_Filiais OrElse Permitida
    End Function

#End Region

#Region "Detalhes"
    Private _Detalhe_Cli_For As Detalhes_Sub_Tabela(Of Cli_For)
    Private _Controlador_Cidade_Geral As Classe_Cidades_Cadastro
    Private _Controlador_Cidade_Contabilista As Classe_Cidades_Cadastro

    ''' <summary>The customer/supplier register of the branch (used in transfers between branches).</summary>
    Public ReadOnly Property Detalhe_Cli_For As Detalhes_Sub_Tabela(Of Cli_For)
        Get
            If _Detalhe_Cli_For Is Nothing Then _Detalhe_Cli_For = New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Cli_For
        End Get
    End Property

    ''' <summary>The city of the branch's address (VerificaCodigoIBGE gives its key and IBGE code).</summary>
    Public ReadOnly Property Controlador_Cidade_Geral As Classe_Cidades_Cadastro
        Get
            If _Controlador_Cidade_Geral Is Nothing Then _Controlador_Cidade_Geral = New Classe_Cidades_Cadastro
            Return _Controlador_Cidade_Geral
        End Get
    End Property

    ''' <summary>The city of the branch's accountant.</summary>
    Public ReadOnly Property Controlador_Cidade_Contabilista As Classe_Cidades_Cadastro
        Get
            If _Controlador_Cidade_Contabilista Is Nothing Then _Controlador_Cidade_Contabilista = New Classe_Cidades_Cadastro
            Return _Controlador_Cidade_Contabilista
        End Get
    End Property
#End Region

End Class

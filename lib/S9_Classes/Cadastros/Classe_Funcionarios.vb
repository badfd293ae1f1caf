Imports System.Data.Entity
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Controller of the employees/users (table Funcionarios): the register screen's row, the searches
''' of the search screens (filtered by Controlador_Filtro and Pesquisa_Filtro_Obrigatorio),
''' duplicate checks and the code fields of the row (Detalhe_*).
''' </summary>
Public Class Classe_Funcionarios
    Inherits S9Classe_Dados(Of Funcionarios)
    Implements IClasse_Dados_Busca_Simples

    Private _Controlador_Filtro As Classe_Configuracoes_Filtros_Funcionarios
    Private _Texto_Pesquisa As String = ""

    ''' <summary>
    ''' FoiCriadoPelaClasseBase: made by another controller, which opens no filter of its own for it.
    ''' StartandoAutomatico (or Filtrar): the user's search filters are read at once; otherwise on first use.
    ''' </summary>
    Public Sub New(Optional FoiCriadoPelaClasseBase As Boolean = False, Optional StartandoAutomatico As Boolean = False, Optional Filtrar As Boolean = False)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.FoiCriadoPelaClasseBase = FoiCriadoPelaClasseBase
        If StartandoAutomatico OrElse Filtrar Then Controlador_Filtro = New Classe_Configuracoes_Filtros_Funcionarios(True)
    End Sub

    ''' <summary>
    ''' Id_Gerente: the searches list only the employees who may authorise as managers (super users).
    ''' </summary>
    Public Sub New(Id_Gerente As Boolean)
        Me.New(False, False)
        Me.Id_Gerente = Id_Gerente
    End Sub

    Public ReadOnly Property FoiCriadoPelaClasseBase As Boolean

    ''' <summary>The searches list only super users.</summary>
    Public Property Id_Gerente As Boolean

    ''' <summary>Whether the searches read the photos of the rows (the full search layout shows them).</summary>
    Public Property Pesquisar_Fotos As Boolean

    ''' <summary>A condition every row of the searches must also meet, checked on the rows read.</summary>
    Public Property Pesquisa_Filtro_Obrigatorio As Func(Of Funcionarios, Boolean)

    ''' <summary>
    ''' The password typed in the register's box, stored protected as the "Nova Senha" dialog stores it (what the login
    ''' check opens); the stored one, which the box shows when a row is read, stays as it is.
    ''' </summary>
    Public Sub Informar_Senha(Digitada As String)
        If Digitada <> Linha.Senha Then Linha.Senha = JaltaRio_Funcoes.Extensoes_Criptografia_Shop8.Criptografa_Texto2(Digitada)
    End Sub

#Region "Filtros"
    Public Property Controlador_Filtro As Classe_Configuracoes_Filtros_Funcionarios
        Get
            If _Controlador_Filtro Is Nothing Then _Controlador_Filtro = New Classe_Configuracoes_Filtros_Funcionarios(True)
            Return _Controlador_Filtro
        End Get
        Set(value As Classe_Configuracoes_Filtros_Funcionarios)
            _Controlador_Filtro = value
            Envia_Propriedade_Alterada("Controlador_Filtro")
        End Set
    End Property

    ''' <summary>Searches the rows whose name, nickname or code holds the text, within the filters.</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto_Pesquisa = If(Texto, "").Trim()
        If Controlador_Filtro.Registros_Pagina > 0 Then Qtde_Por_Pagina = Controlador_Filtro.Registros_Pagina
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Consulta = Filtrar(Contexto_Pesquisa.Set(Of Funcionarios)(), Contexto_Pesquisa.Set(Of Funcionarios_Filiais)(), _Texto_Pesquisa, Controlador_Filtro, Id_Gerente)
        If Nao_Pesquisar_Atual AndAlso Ambiente.Usuario_Atual.Instancia IsNot Nothing Then
            Dim Atual = CInt(Ambiente.Usuario_Atual.Instancia.Ordem)
            Consulta = Consulta.Where(Function(F) F.Ordem <> Atual)
        End If
        If Pesquisa_Filtro_Obrigatorio Is Nothing Then Return Consulta
        ' The condition is code, not a query: the rows are read and then checked.
        Return Consulta.AsEnumerable().Where(Pesquisa_Filtro_Obrigatorio).ToList().AsQueryable()
    End Function

    ''' <summary>The rows of Consulta that hold Texto and meet the filters (the branch's by the branches they may log into, Filiais), in name order.</summary>
    Public Shared Function Filtrar(Consulta As IQueryable(Of Funcionarios), Filiais As IQueryable(Of Funcionarios_Filiais), Texto As String, Filtro As Classe_Configuracoes_Filtros_Funcionarios, Optional Somente_Gerentes As Boolean = False) As IQueryable(Of Funcionarios)
        If Somente_Gerentes Then Consulta = Consulta.Where(Function(F) F.Superusuario)

        ' The branch chosen lists the employees who may log into it, as the employees report does.
        Dim Filial = Classe_Configuracoes_Filtros_Movimento.Ordem_Detalhe(Filtro.Detalhe_Filial)
        If Filial <> 0 Then Consulta = Classe_Funcionarios_Relatorio.Escolher(Consulta, Filiais, 0, Filial, 0, 0, 0, 0)

        If Not Filtro.Todos_Vendedor_Tecnico Then
            If Filtro.Vendedor_Tecnico Then
                Consulta = Consulta.Where(Function(F) F.Vendedor AndAlso F.Tecnico)
            ElseIf Filtro.Vendedor AndAlso Filtro.Tecnico Then
                Consulta = Consulta.Where(Function(F) F.Vendedor OrElse F.Tecnico)
            ElseIf Filtro.Vendedor Then
                Consulta = Consulta.Where(Function(F) F.Vendedor)
            ElseIf Filtro.Tecnico Then
                Consulta = Consulta.Where(Function(F) F.Tecnico)
            End If
        End If

        If Filtro.Filtra_Ativo_Inativo Then
            Dim Inativos = Filtro.Inativo
            Consulta = Consulta.Where(Function(F) F.Inativo = Inativos)
        End If

        Dim Desconsiderar = Filtro.Ordens_Desconsiderar.ToList()
        If Desconsiderar.Count > 0 Then Consulta = Consulta.Where(Function(F) Not Desconsiderar.Contains(F.Ordem))

        Texto = If(Texto, "").Trim()
        If Texto <> "" Then
            If Filtro.Buscar_Apenas_Pelo_Inicio Then
                Consulta = Consulta.Where(Function(F) F.Nome.StartsWith(Texto) OrElse F.Apelido.StartsWith(Texto) OrElse F.Codigo = Texto)
            Else
                Consulta = Consulta.Where(Function(F) F.Nome.Contains(Texto) OrElse F.Apelido.Contains(Texto) OrElse F.Codigo = Texto)
            End If
        End If

        Return Consulta.OrderBy(Function(F) F.Nome).ThenBy(Function(F) F.Ordem)
    End Function
#End Region

#Region "Linha"
    ''' <summary>
    ''' Reads the employee of code Valor (of key Valor with Usar_Ordem); Novo_Contexto drops the
    ''' unsaved changes of the current one.
    ''' </summary>
    Public Overloads Function Acha1(Valor As Long, Novo_Contexto As Boolean, Usar_Ordem As Boolean) As Boolean
        If Usar_Ordem Then
            Dim Ordem = CInt(Valor)
            Return Acha1(Function(F) F.Ordem = Ordem, Nothing, Novo_Contexto)
        End If
        Dim Codigo = Valor.ToString()
        Return Acha1_Codigo(Function(F) F.Codigo = Codigo, Nothing, Novo_Contexto)
    End Function

    ''' <summary>True when another employee already uses the code.</summary>
    Public Function Busca_Codigo_Repitido(Codigo As Object) As Boolean
        Dim Texto = Convert.ToString(Codigo).Trim()
        If Texto = "" Then Return False
        Return Outro_Com(Function(F) F.Codigo = Texto) IsNot Nothing
    End Function

    ''' <summary>The code of another employee of the same name (0 when none).</summary>
    Public Function Busca_Nome_Repetido(Nome As String) As Long
        Dim Texto = If(Nome, "").Trim()
        If Texto = "" Then Return 0
        Return Codigo_De(Outro_Com(Function(F) F.Nome = Texto))
    End Function

    ''' <summary>The code of another employee of the same nickname (0 when none).</summary>
    Public Function Busca_Apelido_Repetido(Apelido As String) As Long
        Dim Texto = If(Apelido, "").Trim()
        If Texto = "" Then Return 0
        Return Codigo_De(Outro_Com(Function(F) F.Apelido = Texto))
    End Function

    ''' <summary>Reads the active employee of key Ordem for a movement (seller, technician ...).</summary>
    Public Function Acha1_Movimento_Ordem(Ordem As Integer) As Boolean
        Return Acha1(Function(F) F.Ordem = Ordem AndAlso Not F.Inativo, Nothing, True)
    End Function

    ''' <summary>Reads the active employee of code Codigo for a movement.</summary>
    Public Function Acha1_Movimento_Codigo(Codigo As Object) As Boolean
        Dim Texto = Convert.ToString(Codigo).Trim()
        If Texto = "" Then Return False
        Return Acha1(Function(F) F.Codigo = Texto AndAlso Not F.Inativo, Nothing, True)
    End Function

    ''' <summary>Reads the employee of code Codigo, active or not.</summary>
    Public Function Acha1_Por_Codigo(Codigo As Object) As Boolean
        Dim Texto = Convert.ToString(Codigo).Trim()
        If Texto = "" Then Return False
        Return Acha1(Function(F) F.Codigo = Texto, Nothing, True)
    End Function

    ''' <summary>Reads the employee of key Ordem afresh, to change the password.</summary>
    Public Function Acha1_Troca_Senha(Ordem As Integer) As Boolean
        If Not Acha1(Function(F) F.Ordem = Ordem, Nothing, True) Then Throw New InvalidOperationException("Funcionário não encontrado.")
        Return True
    End Function

    ''' <summary>
    ''' Gives the row the next free code of Campo up to Maximo among the employees that meet
    ''' Condicao (a condition of the table Funcionarios, e.g. the code range allowed; "": all);
    ''' Por_Filial counts only those of the branch Ordem_Filial (field Campo_Filial). Throws
    ''' Campo_Incorreto when every code up to Maximo is taken.
    ''' </summary>
    Public Function Proximo_Codigo(Maximo As Long, Campo As String, Por_Filial As Boolean, Ordem_Filial As Integer, Campo_Filial As String, Condicao As String, Preencher_Zeros As Boolean) As Long
        Dim Codigo As Long
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Codigo = Proximo_Codigo_Tabela.Calcular(Contexto, "Funcionarios", Maximo, Campo, Por_Filial, Ordem_Filial, Campo_Filial, Condicao)
        End Using
        If Codigo = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Código", "Não há código livre até " & Maximo & ".")
        Linha.Codigo = Proximo_Codigo_Tabela.Formatar(Codigo, Maximo, Preencher_Zeros)
        Return Codigo
    End Function

    Private Function Outro_Com(Condicao As Linq.Expressions.Expression(Of Func(Of Funcionarios, Boolean))) As Funcionarios
        Dim Ordem_Atual = If(Linha Is Nothing, 0, Linha.Ordem)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of Funcionarios)().AsNoTracking().Where(Condicao).FirstOrDefault(Function(F) F.Ordem <> Ordem_Atual)
        End Using
    End Function

    Private Shared Function Codigo_De(Funcionario As Funcionarios) As Long
        Dim Codigo As Long
        If Funcionario Is Nothing OrElse Not Long.TryParse(Funcionario.Codigo, Codigo) Then Return 0
        Return Codigo
    End Function
#End Region

    Private _Controlador_Configuracoes_Avisos As Classe_Funcionarios_Configuracoes_Avisos

    ''' <summary>The notices the employee of the row sees (read again when another employee is read).</summary>
    Public ReadOnly Property Controlador_Configuracoes_Avisos As Classe_Funcionarios_Configuracoes_Avisos
        Get
            Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
            If _Controlador_Configuracoes_Avisos Is Nothing OrElse _Controlador_Configuracoes_Avisos.Ordem_Funcionario <> Ordem Then
                _Controlador_Configuracoes_Avisos = New Classe_Funcionarios_Configuracoes_Avisos(Ordem)
            End If
            Return _Controlador_Configuracoes_Avisos
        End Get
    End Property

    Private _Controlador_Filiais_Permitido As Classe_Funcionarios_Filiais(Of View_Funcionarios_Filiais_Permitido)
    Private _Controlador_Filiais_Restrito As Classe_Funcionarios_Filiais(Of View_Funcionarios_Filiais_Restrito)

    ''' <summary>The branches the employee of the row may log into besides those Filial_Todas gives.</summary>
    Public ReadOnly Property Controlador_Filiais_Permitido As Classe_Funcionarios_Filiais(Of View_Funcionarios_Filiais_Permitido)
        Get
            If _Controlador_Filiais_Permitido Is Nothing Then _Controlador_Filiais_Permitido = New Classe_Funcionarios_Filiais(Of View_Funcionarios_Filiais_Permitido)(True)
            Return _Controlador_Filiais_Permitido
        End Get
    End Property

    ''' <summary>The branches the employee of the row may not log into.</summary>
    Public ReadOnly Property Controlador_Filiais_Restrito As Classe_Funcionarios_Filiais(Of View_Funcionarios_Filiais_Restrito)
        Get
            If _Controlador_Filiais_Restrito Is Nothing Then _Controlador_Filiais_Restrito = New Classe_Funcionarios_Filiais(Of View_Funcionarios_Filiais_Restrito)(False)
            Return _Controlador_Filiais_Restrito
        End Get
    End Property

    Private _Controlador_Op_Entradas As Classe_Funcionarios_Operacoes(Of View_Funcionarios_Operacoes_Entrada)
    Private _Controlador_Op_Saidas As Classe_Funcionarios_Operacoes(Of View_Funcionarios_Operacoes_Saida)

    ''' <summary>The entry operations the employee of the row may use when his operations are limited.</summary>
    Public ReadOnly Property Controlador_Op_Entradas As Classe_Funcionarios_Operacoes(Of View_Funcionarios_Operacoes_Entrada)
        Get
            If _Controlador_Op_Entradas Is Nothing Then _Controlador_Op_Entradas = New Classe_Funcionarios_Operacoes(Of View_Funcionarios_Operacoes_Entrada)("E")
            Return _Controlador_Op_Entradas
        End Get
    End Property

    ''' <summary>The exit operations the employee of the row may use when his operations are limited.</summary>
    Public ReadOnly Property Controlador_Op_Saidas As Classe_Funcionarios_Operacoes(Of View_Funcionarios_Operacoes_Saida)
        Get
            If _Controlador_Op_Saidas Is Nothing Then _Controlador_Op_Saidas = New Classe_Funcionarios_Operacoes(Of View_Funcionarios_Operacoes_Saida)("S")
            Return _Controlador_Op_Saidas
        End Get
    End Property

    ''' <summary>
    ''' Raises Campo_Obrigatorio_Branco for the first field the employee lacks: code, name, nickname and the password the
    ''' login asks.
    ''' </summary>
    Public Sub Validar()
        If String.IsNullOrWhiteSpace(Linha.Codigo) Then Throw New Campo_Obrigatorio_Branco("Código")
        If String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New Campo_Obrigatorio_Branco("Nome")
        If String.IsNullOrWhiteSpace(Linha.Apelido) Then Throw New Campo_Obrigatorio_Branco("Apelido")
        If String.IsNullOrEmpty(Linha.Senha) Then Throw New Campo_Obrigatorio_Branco("Senha")
    End Sub

    ''' <summary>
    ''' Checks the employee (Validar) and writes him, the lists of branches and operations that were read, and the photos
    ''' changed; with Usar_Permissoes also his security entries, permissions, service order situations and default registers.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        Validar()
        If _Detalhe_Cli_For IsNot Nothing Then Linha.Ordem_Cli_For = If(IsNumeric(_Detalhe_Cli_For.Valor_Salvar), CInt(_Detalhe_Cli_For.Valor_Salvar), 0)
        Dim Ordem_Anterior = Linha.Ordem
        MyBase.Gravar_Linha()
        Gravar_Sublistas(Ordem_Anterior)
        If Ordem_Anterior = 0 Then Liberar_Tabelas_Preco(Linha.Ordem)
        If _Controlador_Filiais_Permitido IsNot Nothing Then _Controlador_Filiais_Permitido.Gravar(Linha.Ordem)
        If _Controlador_Filiais_Restrito IsNot Nothing Then _Controlador_Filiais_Restrito.Gravar(Linha.Ordem)
        If _Controlador_Op_Entradas IsNot Nothing Then _Controlador_Op_Entradas.Gravar(Linha.Ordem)
        If _Controlador_Op_Saidas IsNot Nothing Then _Controlador_Op_Saidas.Gravar(Linha.Ordem)
        Gravar_Fotos()
    End Sub

#Region "Fotos"
    Private _Fotos As List(Of Funcionarios_Fotos)
    Private _Fotos_Ordem As Integer = -1
    Private ReadOnly _Fotos_Removidas As New List(Of Funcionarios_Fotos)

    ''' <summary>The photos of the employee of the row (read once per employee).</summary>
    Private Function Fotos() As List(Of Funcionarios_Fotos)
        Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
        If _Fotos Is Nothing OrElse _Fotos_Ordem <> Ordem Then
            _Fotos_Ordem = Ordem
            _Fotos_Removidas.Clear()
            _Fotos = Fotos_Do_Funcionario(Ordem)
        End If
        Return _Fotos
    End Function

    Private Function Fotos_Do_Funcionario(Ordem As Integer) As List(Of Funcionarios_Fotos)
        If Ordem = 0 Then Return New List(Of Funcionarios_Fotos)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of Funcionarios_Fotos)().AsNoTracking().Where(Function(F) F.Ordem_Funcionario = Ordem).ToList()
        End Using
    End Function

    ''' <summary>Puts Imagem (JPEG as base 64 text) at the position of the employee's photos; written with the row.</summary>
    Public Sub Altera_Foto(Posicao As Integer, Imagem As String)
        Dim Foto = Fotos().FirstOrDefault(Function(F) F.Posicao = CStr(Posicao))
        If Foto Is Nothing Then
            Foto = New Funcionarios_Fotos With {.Posicao = CStr(Posicao)}
            Fotos().Add(Foto)
        End If
        Foto.Imagem = Imagem
    End Sub

    ''' <summary>Takes the photo of the position out; deleted with the row.</summary>
    Public Sub Remove_Foto(Posicao As Integer)
        Dim Foto = Fotos().FirstOrDefault(Function(F) F.Posicao = CStr(Posicao))
        If Foto Is Nothing Then Exit Sub
        Fotos().Remove(Foto)
        If Foto.Ordem <> 0 Then _Fotos_Removidas.Add(Foto)
    End Sub

    ''' <summary>The bytes of the photo at the position, of the employee Ordem_Funcionario (0: of the row); none when there is no photo.</summary>
    Public Function Retorna_Foto(Posicao As Integer, Ordem_Funcionario As Integer) As Byte()
        Dim Lista_Fotos = If(Ordem_Funcionario = 0 OrElse (Linha IsNot Nothing AndAlso Linha.Ordem = Ordem_Funcionario), Fotos(), Fotos_Do_Funcionario(Ordem_Funcionario))
        Dim Foto = Lista_Fotos.FirstOrDefault(Function(F) F.Posicao = CStr(Posicao))
        If Foto Is Nothing OrElse String.IsNullOrEmpty(Foto.Imagem) Then Return New Byte() {}
        Return Convert.FromBase64String(Foto.Imagem)
    End Function

    Private Sub Gravar_Fotos()
        ' Only the photos read for this employee (or for the new row just written).
        If _Fotos Is Nothing OrElse (_Fotos_Ordem <> 0 AndAlso _Fotos_Ordem <> Linha.Ordem) Then Exit Sub
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            For Each Foto In _Fotos_Removidas
                Contexto.Entry(Foto).State = EntityState.Deleted
            Next
            For Each Foto In _Fotos
                Foto.Ordem_Funcionario = Linha.Ordem
                Contexto.Entry(Foto).State = If(Foto.Ordem = 0, EntityState.Added, EntityState.Modified)
            Next
            Contexto.SaveChanges()
        End Using
        _Fotos_Removidas.Clear()
        _Fotos_Ordem = Linha.Ordem
    End Sub
#End Region

#Region "Detalhes"
    Private _Detalhe_Filial As Detalhes_Sub_Tabela(Of Filiais)
    Private _Detalhe_Cli_For As Detalhes_Sub_Tabela(Of Cli_For)

    ''' <summary>The branch of the employee.</summary>
    Public ReadOnly Property Detalhe_Filial As Detalhes_Sub_Tabela(Of Filiais)
        Get
            If _Detalhe_Filial Is Nothing Then _Detalhe_Filial = New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Filial
        End Get
    End Property

    ''' <summary>The customer/supplier register of the employee (Ordem_Cli_For).</summary>
    Public ReadOnly Property Detalhe_Cli_For As Detalhes_Sub_Tabela(Of Cli_For)
        Get
            If _Detalhe_Cli_For Is Nothing Then
                _Detalhe_Cli_For = New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
                If Linha IsNot Nothing Then _Detalhe_Cli_For.Valor_Salvar = Linha.Ordem_Cli_For
            End If
            Return _Detalhe_Cli_For
        End Get
    End Property
    Private _Detalhe_Pais As Detalhes_Sub_Tabela(Of Paises)

    ''' <summary>The country of the employee's address.</summary>
    Public ReadOnly Property Detalhe_Pais As Detalhes_Sub_Tabela(Of Paises)
        Get
            If _Detalhe_Pais Is Nothing Then _Detalhe_Pais = New Detalhes_Sub_Tabela(Of Paises)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Pais
        End Get
    End Property
#End Region

#Region "Permissões e listas da linha"
    ''' <summary>
    ''' Set by the employees screen on the controller it shares with its search: the row's security entries,
    ''' permissions, service order situations and default registers are then written with the row.
    ''' </summary>
    Public Property Usar_Permissoes As Boolean

    Private Function Ordem_Atual() As Integer
        Return If(Linha Is Nothing, 0, Linha.Ordem)
    End Function

    ''' <summary>Another row becomes current: the lists bound to it are read again when next shown, its supplier (Detalhe_Cli_For), once made, at once.</summary>
    Public Overrides Property Linha As Funcionarios
        Get
            Return MyBase.Linha
        End Get
        Set(value As Funcionarios)
            MyBase.Linha = value
            If _Detalhe_Cli_For IsNot Nothing Then _Detalhe_Cli_For.Valor_Salvar = If(value Is Nothing, 0, value.Ordem_Cli_For)
            For Each Nome In {"Controlador_Segurancas", "Controlador_Permissoes", "Controlador_Situacoes_OS", "Controlador_Historico", "Controlador_Tab_Bloqueadas", "Lista_Caixas_Padrao", "Permite_Selecionar_Caixa_Detalhe",
                      "Comissao_Vendas_Padrao_Vista", "Comissao_Vendas_Padrao_Prazo", "Comissao_Servicos_Padrao_Vista", "Comissao_Vendas_2_Vista", "Comissao_Servicos_2_Vista"}
                Envia_Propriedade_Alterada(Nome)
            Next
        End Set
    End Property

    ''' <summary>The commission rates of the row, which the commission tab binds on the controller.</summary>
    Public Property Comissao_Vendas_Padrao_Vista As Decimal
        Get
            Return If(Linha Is Nothing, 0D, Linha.Comissao_Vendas_Padrao_Vista)
        End Get
        Set(value As Decimal)
            If Linha IsNot Nothing Then Linha.Comissao_Vendas_Padrao_Vista = value
        End Set
    End Property

    Public Property Comissao_Vendas_Padrao_Prazo As Decimal
        Get
            Return If(Linha Is Nothing, 0D, Linha.Comissao_Vendas_Padrao_Prazo)
        End Get
        Set(value As Decimal)
            If Linha IsNot Nothing Then Linha.Comissao_Vendas_Padrao_Prazo = value
        End Set
    End Property

    Public Property Comissao_Servicos_Padrao_Vista As Decimal
        Get
            Return If(Linha Is Nothing, 0D, Linha.Comissao_Servicos_Padrao_Vista)
        End Get
        Set(value As Decimal)
            If Linha IsNot Nothing Then Linha.Comissao_Servicos_Padrao_Vista = value
        End Set
    End Property

    Public Property Comissao_Vendas_2_Vista As Decimal
        Get
            Return If(Linha Is Nothing, 0D, Linha.Comissao_Vendas_2_Vista)
        End Get
        Set(value As Decimal)
            If Linha IsNot Nothing Then Linha.Comissao_Vendas_2_Vista = value
        End Set
    End Property

    Public Property Comissao_Servicos_2_Vista As Decimal
        Get
            Return If(Linha Is Nothing, 0D, Linha.Comissao_Servicos_2_Vista)
        End Get
        Set(value As Decimal)
            If Linha IsNot Nothing Then Linha.Comissao_Servicos_2_Vista = value
        End Set
    End Property

    Private _Controlador_Funcionarios_Permissoes_Func As Classe_Funcionarios_Permissoes

    ''' <summary>What the user logged in may see and do in the employees screen (its tabs).</summary>
    Public ReadOnly Property Controlador_Funcionarios_Permissoes_Func As Classe_Funcionarios_Permissoes
        Get
            If _Controlador_Funcionarios_Permissoes_Func Is Nothing Then
                Dim Usuario = TryCast(Ambiente.Usuario_Atual.Instancia, Funcionarios)
                _Controlador_Funcionarios_Permissoes_Func = New Classe_Funcionarios_Permissoes(If(Usuario Is Nothing, 0, Usuario.Ordem))
            End If
            Return _Controlador_Funcionarios_Permissoes_Func
        End Get
    End Property

    Private _Controlador_Segurancas As S9_Funcoes.Seguranca.Classe_Segurancas
    Private _Segurancas_Ordem As Integer = -1

    ''' <summary>
    ''' The security entries of the employee of the row (table Segurancas, read by Classe_Segurancas.Consultar_Seguranca):
    ''' an editable list, entries added or removed in it are written with the row.
    ''' </summary>
    Public ReadOnly Property Controlador_Segurancas As S9_Funcoes.Seguranca.Classe_Segurancas
        Get
            Dim Ordem = Ordem_Atual()
            If _Controlador_Segurancas Is Nothing OrElse _Segurancas_Ordem <> Ordem Then
                _Controlador_Segurancas = New S9_Funcoes.Seguranca.Classe_Segurancas()
                _Controlador_Segurancas.Inicia_Lista_Editavel(GetType(Segurancas))
                For Each Entrada In _Controlador_Segurancas.Contexto_Lista.Set(Of Segurancas)().Where(Function(S) S.Funcionario = Ordem).OrderBy(Function(S) S.Ordem).ToList()
                    _Controlador_Segurancas.Lista.Add(Entrada)
                Next
                _Segurancas_Ordem = Ordem
            End If
            Return _Controlador_Segurancas
        End Get
    End Property

    Private _Controlador_Permissoes As Classe_Permissoes_Funcionario

    ''' <summary>The permissions (Funcionarios_Conf) of the employee of the row, by folder.</summary>
    Public ReadOnly Property Controlador_Permissoes As Classe_Permissoes_Funcionario
        Get
            If _Controlador_Permissoes Is Nothing Then _Controlador_Permissoes = New Classe_Permissoes_Funcionario
            If _Controlador_Permissoes.Ordem_Funcionario <> Ordem_Atual() Then _Controlador_Permissoes.Pesquisar(Ordem_Atual())
            Return _Controlador_Permissoes
        End Get
    End Property

    Private _Controlador_Situacoes_OS As Classe_Funcionarios_Situacoes_OS
    Private _Situacoes_Ordem As Integer = -1

    ''' <summary>The service order situations the employee of the row may use.</summary>
    Public ReadOnly Property Controlador_Situacoes_OS As Classe_Funcionarios_Situacoes_OS
        Get
            If _Controlador_Situacoes_OS Is Nothing Then _Controlador_Situacoes_OS = New Classe_Funcionarios_Situacoes_OS
            If _Situacoes_Ordem <> Ordem_Atual() Then
                _Situacoes_Ordem = Ordem_Atual()
                _Controlador_Situacoes_OS.Pesquisar(_Situacoes_Ordem, False)
            End If
            Return _Controlador_Situacoes_OS
        End Get
    End Property

    Private _Controlador_Historico As Classe_Funcionarios_Historico

    ''' <summary>The career history of the employee of the row.</summary>
    Public ReadOnly Property Controlador_Historico As Classe_Funcionarios_Historico
        Get
            If _Controlador_Historico Is Nothing Then
                _Controlador_Historico = New Classe_Funcionarios_Historico
                _Controlador_Historico.Pesquisar(Ordem_Atual(), False)
            ElseIf _Controlador_Historico.Ordem_Funcionario <> Ordem_Atual() Then
                _Controlador_Historico.Pesquisar(Ordem_Atual(), False)
            End If
            Return _Controlador_Historico
        End Get
    End Property

    Private _Controlador_Caixas_Padrao As Classe_Funcionarios_Caixas_Padrao

    ''' <summary>The default registers of the employee, one per branch.</summary>
    Public ReadOnly Property Controlador_Caixas_Padrao As Classe_Funcionarios_Caixas_Padrao
        Get
            If _Controlador_Caixas_Padrao Is Nothing Then _Controlador_Caixas_Padrao = New Classe_Funcionarios_Caixas_Padrao
            Return _Controlador_Caixas_Padrao
        End Get
    End Property

    ''' <summary>The branches with the default register of the employee of the row in each.</summary>
    Public ReadOnly Property Lista_Caixas_Padrao As IList
        Get
            If Controlador_Caixas_Padrao.Carregado_Para <> Ordem_Atual() Then Controlador_Caixas_Padrao.Carregar(Ordem_Atual())
            Return Controlador_Caixas_Padrao.Lista_Caixas_Padrao
        End Get
    End Property

    ''' <summary>Whether the employee of the row may change the default register when he launches a movement.</summary>
    Public Property Permite_Selecionar_Caixa_Detalhe As Boolean
        Get
            If Controlador_Caixas_Padrao.Carregado_Para <> Ordem_Atual() Then Controlador_Caixas_Padrao.Carregar(Ordem_Atual())
            Return Controlador_Caixas_Padrao.Permite_Alterar
        End Get
        Set(value As Boolean)
            Controlador_Caixas_Padrao.Permite_Alterar = value
            Envia_Propriedade_Alterada("Permite_Selecionar_Caixa_Detalhe")
        End Set
    End Property

    Private _Controlador_Lista_Funcionarios As Classe_Lista_Funcionarios_Permissoes

    ''' <summary>
    ''' The employees the permissions of the row may be copied to (read on first use); Linha.Permissoes then holds
    ''' the permissions of the row as the permissions tab shows them. The copies are written with the row.
    ''' </summary>
    Public ReadOnly Property Controlador_Lista_Funcionarios As Classe_Lista_Funcionarios_Permissoes
        Get
            If _Controlador_Lista_Funcionarios Is Nothing Then _Controlador_Lista_Funcionarios = New Classe_Lista_Funcionarios_Permissoes
            If Linha IsNot Nothing Then Linha.Permissoes = Controlador_Permissoes.Lista.Cast(Of Funcionarios_Conf)().ToList()
            Return _Controlador_Lista_Funcionarios
        End Get
    End Property

    Private _Controlador_Tab_Bloqueadas As Classe_Funcionarios_Tab_Bloqueadas
    Private _Controlador_Tabelas As List(Of Tabelas_Preco)

    ''' <summary>The price tables of the employee of the row (read when the tab asks for them).</summary>
    Public ReadOnly Property Controlador_Tab_Bloqueadas As Classe_Funcionarios_Tab_Bloqueadas
        Get
            If _Controlador_Tab_Bloqueadas Is Nothing Then _Controlador_Tab_Bloqueadas = New Classe_Funcionarios_Tab_Bloqueadas
            If _Controlador_Tab_Bloqueadas.Ordem_Funcionario <> Ordem_Atual() Then
                _Controlador_Tab_Bloqueadas.Pesquisar(Ordem_Atual())
                _Controlador_Tabelas = _Controlador_Tab_Bloqueadas.Tabelas()
            End If
            Return _Controlador_Tab_Bloqueadas
        End Get
    End Property

    ''' <summary>The price tables of the system, read with the employee's tables (Nothing before the tab read them).</summary>
    Public ReadOnly Property Controlador_Tabelas As List(Of Tabelas_Preco)
        Get
            Return _Controlador_Tabelas
        End Get
    End Property

    ''' <summary>
    ''' Releases every price table to a new employee, as a table's release to all the employees does (the movements refuse
    ''' the tables not released to him).
    ''' </summary>
    Private Sub Liberar_Tabelas_Preco(Ordem_Funcionario As Integer)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            For Each Tabela In Contexto.Set(Of Tabelas_Preco)().AsNoTracking().Where(Function(T) T.Ordem > 0).ToList()
                Contexto.Set(Of View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco)().Add(New View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco With {
                    .Ordem = Tabela.Ordem, .Nome = Tabela.Nome, .Ordem_Funcionario = Ordem_Funcionario})
            Next
            Contexto.SaveChanges()
        End Using
    End Sub

    ''' <summary>Writes the lists read for the row (Ordem_Anterior: its key before it was written, 0 when new).</summary>
    Private Sub Gravar_Sublistas(Ordem_Anterior As Integer)
        If Not Usar_Permissoes Then Exit Sub
        Dim Ordem = Linha.Ordem
        If _Controlador_Segurancas IsNot Nothing AndAlso _Segurancas_Ordem = Ordem_Anterior Then
            For Each Entrada As Segurancas In _Controlador_Segurancas.Lista
                Entrada.Seta_Funcionario(Ordem)
            Next
            _Controlador_Segurancas.Gravar_Lista()
            _Segurancas_Ordem = Ordem
        End If
        If _Controlador_Permissoes IsNot Nothing AndAlso _Controlador_Permissoes.Ordem_Funcionario = Ordem_Anterior Then _Controlador_Permissoes.Gravar(Ordem)
        If _Controlador_Situacoes_OS IsNot Nothing AndAlso _Situacoes_Ordem = Ordem_Anterior Then
            _Controlador_Situacoes_OS.Gravar(Ordem, Ordem_Anterior)
            _Situacoes_Ordem = Ordem
        End If
        If _Controlador_Caixas_Padrao IsNot Nothing AndAlso _Controlador_Caixas_Padrao.Carregado_Para = Ordem_Anterior Then _Controlador_Caixas_Padrao.Gravar(Ordem)
        If _Controlador_Tab_Bloqueadas IsNot Nothing AndAlso _Controlador_Tab_Bloqueadas.Ordem_Funcionario = Ordem_Anterior AndAlso Ordem_Anterior <> 0 Then _Controlador_Tab_Bloqueadas.Gravar_Lista()
        If _Controlador_Lista_Funcionarios IsNot Nothing Then _Controlador_Lista_Funcionarios.Gravar()
    End Sub

    ''' <summary>Gives every other employee the security entries of the employee of the row (as they are in its list).</summary>
    Public Sub Copiar_Permissoes_Para_Todos()
        Dim Ordem = Ordem_Atual()
        Dim Ordens As List(Of Integer)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Ordens = Contexto.Set(Of Funcionarios)().Where(Function(F) F.Ordem <> Ordem).Select(Function(F) F.Ordem).ToList()
        End Using
        Copiar_Permissoes_Para_Alguns(Ordens)
    End Sub

    ''' <summary>Gives the employees of keys Ordens the security entries of the employee of the row, in place of theirs.</summary>
    Public Sub Copiar_Permissoes_Para_Alguns(Ordens As IEnumerable(Of Integer))
        Dim Origem = Controlador_Segurancas.Lista.Cast(Of Segurancas)().ToList()
        Dim Destinos = Ordens.Where(Function(O) O <> Ordem_Atual()).Distinct().ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Tabela = Contexto.Set(Of Segurancas)()
            Tabela.RemoveRange(Tabela.Where(Function(S) Destinos.Contains(S.Funcionario)).ToList())
            For Each Destino In Destinos
                For Each Entrada In Origem
                    Tabela.Add(New Segurancas With {.Funcionario = Destino, .Codigo = Entrada.Codigo, .Grupo = Entrada.Grupo, .Opcao = Entrada.Opcao,
                                                    .Gravar = Entrada.Gravar, .Alterar = Entrada.Alterar, .Apagar = Entrada.Apagar,
                                                    .Habilita_Gravar = Entrada.Habilita_Gravar, .Habilita_Alterar = Entrada.Habilita_Alterar, .Habilita_Apagar = Entrada.Habilita_Apagar})
                Next
            Next
            Contexto.SaveChanges()
        End Using
    End Sub
#End Region

#Region "Busca para mensagens"
    ''' <summary>The searches leave out the user logged in (a message is not sent to its sender).</summary>
    Public Property Nao_Pesquisar_Atual As Boolean

    ''' <summary>Puts in each employee of the search list his main photo (Foto_Imagem).</summary>
    Public Sub Buscar_Fotos_Pesquisa()
        If Lista Is Nothing Then Exit Sub
        Dim Fotos As New Classe_Funcionarios_Fotos
        For Each Funcionario In Lista.OfType(Of Funcionarios)().ToList()
            Funcionario.Foto_Imagem = Fotos.Configura_Foto(Funcionario.Ordem, 0)
        Next
    End Sub
#End Region

#Region "Cópia de outro funcionário"
    ''' <summary>The row read by Acha1_Pesquisa (another employee whose data are copied into Linha).</summary>
    Public Property Linha_Pesquisa As Object

    ''' <summary>Reads into Linha_Pesquisa, without tracking, the first row of T that meets the condition; Linha stays.</summary>
    Public Function Acha1_Pesquisa(Of T As Class)(Condicao As Linq.Expressions.Expression(Of Func(Of T, Boolean))) As Boolean
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Linha_Pesquisa = Contexto.Set(Of T)().AsNoTracking().Where(Condicao).FirstOrDefault()
        End Using
        Return Linha_Pesquisa IsNot Nothing
    End Function

    ''' <summary>Tells the screens that the row and its code fields changed (after data were copied into it).</summary>
    Public Sub Envia_Propriedade_Detalhes()
        For Each Nome In {"Linha", "Detalhe_Filial", "Detalhe_Cli_For", "Detalhe_Pais"}
            Envia_Propriedade_Alterada(Nome)
        Next
    End Sub
#End Region

#Region "Liberação por senha"

    ''' <summary>The password screen Validar_Alterar_Forma_Recebimento_Pagamento_Agrupado opens (Libera_Senha: an employee with the right gives his password).</summary>
    Public Property Inicializar_Senha As S9_Funcoes.Tela = S9_Funcoes.Tela.Libera_Senha

    ''' <summary>The end of a release by password: Liberado tells whether an employee with the right released it (Ordem_Funcionario: who).</summary>
    Public Event Senha_Inicializada(Liberado As Boolean, Ordem_Funcionario As Integer)

    ''' <summary>The permission of the sale screen that lets an employee change the payment forms of a movement.</summary>
    Private Const Permissao_Alterar_Formas As String = "VENDAS_PODE_GRAVAR_FORMA_PAGTO"
    Private Const Tela_Saidas As String = "Saidas"

    ''' <summary>
    ''' Releases the change of the payment forms (received together) of a movement: the current employee with the
    ''' permission releases it at once; otherwise the password screen of Inicializar_Senha asks an active employee with
    ''' the permission for his code or nickname and password. Senha_Inicializada tells the outcome (not released when
    ''' cancelled, or the employee, his password or his permission do not match).
    ''' </summary>
    Public Sub Validar_Alterar_Forma_Recebimento_Pagamento_Agrupado()
        Dim Ordem_Atual As Integer = If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem))
        If Ordem_Atual <> 0 AndAlso New Permissoes(Tela_Saidas, Ordem_Atual, Permissao_Alterar_Formas).Valor_Boolean(Permissao_Alterar_Formas) Then
            RaiseEvent Senha_Inicializada(True, Ordem_Atual)
            Exit Sub
        End If
        Dim Identificacao As String = "", Senha As String = ""
        If Inicializar_Senha <> S9_Funcoes.Tela.Libera_Senha OrElse
           Not S9_Funcoes.Dialogo.Dialogo_Simples.Pedir_Funcionario_Senha("Informe um funcionário com permissão para alterar as formas de pagamento.", Identificacao, Senha) Then
            RaiseEvent Senha_Inicializada(False, 0)
            Exit Sub
        End If
        Dim Ordem = Ordem_Liberador(Identificacao, Senha)
        RaiseEvent Senha_Inicializada(Ordem <> 0, Ordem)
    End Sub

    ''' <summary>The active employee of the code or nickname whose password it is and who has the permission to change payment forms (0: none).</summary>
    Private Function Ordem_Liberador(Identificacao As String, Senha As String) As Integer
        If String.IsNullOrEmpty(Identificacao) OrElse String.IsNullOrEmpty(Senha) Then Return 0
        Dim Candidatos As List(Of Funcionarios)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Candidatos = Contexto.Set(Of Funcionarios)().AsNoTracking().Where(Function(F) Not F.Inativo AndAlso (F.Codigo = Identificacao OrElse F.Apelido = Identificacao)).ToList()
        End Using
        Dim Liberador = Candidatos.FirstOrDefault(Function(F) Classe_Login.Senha_Confere(F.Senha, Senha) AndAlso
                                                      New Permissoes(Tela_Saidas, F.Ordem, Permissao_Alterar_Formas).Valor_Boolean(Permissao_Alterar_Formas))
        Return If(Liberador Is Nothing, 0, Liberador.Ordem)
    End Function

#End Region

End Class

Imports System.Data.Entity
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Controller of the customers/suppliers (table Cli_For): the register screen's row, the searches
''' of the search screens (filtered by Controlador_Filtro), code checks and the code fields of the
''' row (Detalhe_*).
''' </summary>
Public Class Classe_Cli_For
    Inherits S9Classe_Dados(Of Cli_For)
    Implements IClasse_Dados_Busca_Simples

    Private _Controlador_Filtro As Classe_Configuracoes_Filtros_Cli_For
    Private ReadOnly _Nome_Tela As String
    Private _Texto_Pesquisa As String = ""

    ''' <summary>
    ''' FoiCriadoPelaClasseBase: made by another controller, which opens no filter of its own for it.
    ''' StartandoAutomatico: the search filters of Nome_Tela (default "Busca_Cli_For") are read at
    ''' once; otherwise on first use.
    ''' </summary>
    Public Sub New()
        Me.New(False)
    End Sub

    Public Sub New(FoiCriadoPelaClasseBase As Boolean, Optional StartandoAutomatico As Boolean = False, Optional Nome_Tela As String = "")
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.FoiCriadoPelaClasseBase = FoiCriadoPelaClasseBase
        _Nome_Tela = If(String.IsNullOrEmpty(Nome_Tela), "Busca_Cli_For", Nome_Tela)
        If StartandoAutomatico Then Criar_Controlador_Filtros(_Nome_Tela)
    End Sub

    Public ReadOnly Property FoiCriadoPelaClasseBase As Boolean

    Private _Controlador_Permissoes As Classe_Cli_For_Permissoes

    ''' <summary>The permissions of the user on the register (read on first use).</summary>
    Public ReadOnly Property Controlador_Permissoes As Classe_Cli_For_Permissoes
        Get
            If _Controlador_Permissoes Is Nothing Then _Controlador_Permissoes = New Classe_Cli_For_Permissoes(Ambiente.Usuario_Atual.Instancia.Ordem)
            Return _Controlador_Permissoes
        End Get
    End Property

    Private _Controlador_Cidade_Cadastrais As Classe_Cidades_Cadastro
    Private _Controlador_Cidade_Entrega As Classe_Cidades_Cadastro
    Private _Controlador_Cidade_Cobranca As Classe_Cidades_Cadastro

    ''' <summary>The city of the row's main address (VerificaCodigoIBGE gives its key and IBGE code).</summary>
    Public ReadOnly Property Controlador_Cidade_Cadastrais As Classe_Cidades_Cadastro
        Get
            If _Controlador_Cidade_Cadastrais Is Nothing Then _Controlador_Cidade_Cadastrais = New Classe_Cidades_Cadastro
            Return _Controlador_Cidade_Cadastrais
        End Get
    End Property

    ''' <summary>The city of the row's delivery address.</summary>
    Public ReadOnly Property Controlador_Cidade_Entrega As Classe_Cidades_Cadastro
        Get
            If _Controlador_Cidade_Entrega Is Nothing Then _Controlador_Cidade_Entrega = New Classe_Cidades_Cadastro
            Return _Controlador_Cidade_Entrega
        End Get
    End Property

    ''' <summary>The city of the row's billing address.</summary>
    Public ReadOnly Property Controlador_Cidade_Cobranca As Classe_Cidades_Cadastro
        Get
            If _Controlador_Cidade_Cobranca Is Nothing Then _Controlador_Cidade_Cobranca = New Classe_Cidades_Cadastro
            Return _Controlador_Cidade_Cobranca
        End Get
    End Property

    Private _Controlador_Efetuados As Classe_Cli_For_Efetuados

    ''' <summary>The contacts made with the row (Pesquisar with its Ordem lists them).</summary>
    Public ReadOnly Property Controlador_Efetuados As Classe_Cli_For_Efetuados
        Get
            If _Controlador_Efetuados Is Nothing Then _Controlador_Efetuados = New Classe_Cli_For_Efetuados
            Return _Controlador_Efetuados
        End Get
    End Property

    Private _Controlador_Contatos As Classe_Cli_For_Contatos

    ''' <summary>The people to talk to at the row (Acha_Contatos lists them).</summary>
    Public ReadOnly Property Controlador_Contatos As Classe_Cli_For_Contatos
        Get
            If _Controlador_Contatos Is Nothing Then _Controlador_Contatos = New Classe_Cli_For_Contatos
            Return _Controlador_Contatos
        End Get
    End Property

    ''' <summary>Lists the contacts of the current row (Atualizar: read again from the database).</summary>
    Public Sub Acha_Contatos(Optional Atualizar As Boolean = False)
        Controlador_Contatos.Pesquisar(If(Linha Is Nothing, 0, Linha.Ordem), Atualizar)
    End Sub

    ''' <summary>Whether the searches read the photos of the rows (the full search layout shows them).</summary>
    Public Property Pesquisar_Fotos As Boolean

    Private _Configuracao As Classe_Cli_For_Configuracoes

    ''' <summary>The settings of the register (read on first use).</summary>
    Public ReadOnly Property Configuracao As Classe_Cli_For_Configuracoes
        Get
            If _Configuracao Is Nothing Then _Configuracao = New Classe_Cli_For_Configuracoes
            Return _Configuracao
        End Get
    End Property

    ''' <summary>Why the last search by code found nothing ("" when it found the row).</summary>
    Public Property Mensagem_Erro_Busca As String = ""

    Private _Controlador_Fotos As Classe_Cli_For_Fotos

    ''' <summary>The photo of the row (Acha_Foto_CliFor reads it).</summary>
    Public ReadOnly Property Controlador_Fotos As Classe_Cli_For_Fotos
        Get
            If _Controlador_Fotos Is Nothing Then _Controlador_Fotos = New Classe_Cli_For_Fotos
            Return _Controlador_Fotos
        End Get
    End Property

    ''' <summary>Writes Imagem (JPEG as base 64 text) as the photo of the saved row.</summary>
    Public Sub Gravar_Foto(Imagem As String)
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Foto", "Grave o cadastro antes de incluir a foto.")
        If Controlador_Fotos.Linha Is Nothing OrElse Controlador_Fotos.Linha.Ordem_Cli_For <> Linha.Ordem Then Controlador_Fotos.Acha_Foto_CliFor(Linha.Ordem)
        Controlador_Fotos.Linha.Foto = Imagem
        Controlador_Fotos.Gravar(Linha.Ordem)
    End Sub

    ''' <summary>
    ''' Raises Campo_Obrigatorio_Branco, under the name the register marks, for the first field the row lacks: the code,
    ''' name, type and person kind, and those the settings require on saving (OBRIGATORIO_*): a person's CPF and RG, a
    ''' company's CNPJ, the CEP, address, number, complement, district, city and state, the main phone, the class and the
    ''' delivery address.
    ''' </summary>
    Public Sub Validar()
        Dim C = Configuracao
        Dim Fisica = Linha.Fisica_Juridica = "F", Juridica = Linha.Fisica_Juridica = "J"
        If String.IsNullOrWhiteSpace(Linha.Codigo) Then Throw New Campo_Obrigatorio_Branco("Código")
        If String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New Campo_Obrigatorio_Branco("Nome")
        If String.IsNullOrWhiteSpace(Linha.Tipo) Then Throw New Campo_Obrigatorio_Branco("Tipo")
        If String.IsNullOrWhiteSpace(Linha.Fisica_Juridica) Then Throw New Campo_Obrigatorio_Branco("Física/Jurídica")
        If C.OBRIGATORIO_CPF AndAlso Fisica AndAlso String.IsNullOrWhiteSpace(Linha.CPF) Then Throw New Campo_Obrigatorio_Branco("CPF")
        If C.OBRIGATORIO_RG AndAlso Fisica AndAlso String.IsNullOrWhiteSpace(Linha.RG) Then Throw New Campo_Obrigatorio_Branco("RG")
        If C.OBRIGATORIO_CNPJ AndAlso Juridica AndAlso String.IsNullOrWhiteSpace(Linha.CNPJ) Then Throw New Campo_Obrigatorio_Branco("CNPJ")
        If C.OBRIGATORIO_CEP AndAlso String.IsNullOrWhiteSpace(Linha.CEP) Then Throw New Campo_Obrigatorio_Branco("CEP")
        If C.OBRIGATORIO_ENDERECO AndAlso String.IsNullOrWhiteSpace(Linha.Endereco) Then Throw New Campo_Obrigatorio_Branco("Endereço")
        If C.OBRIGATORIO_NUMERO AndAlso String.IsNullOrWhiteSpace(Linha.Numero) Then Throw New Campo_Obrigatorio_Branco("Número")
        If C.OBRIGATORIO_COMPLEMENTO AndAlso String.IsNullOrWhiteSpace(Linha.Complemento) Then Throw New Campo_Obrigatorio_Branco("Complemento")
        If C.OBRIGATORIO_BAIRRO AndAlso String.IsNullOrWhiteSpace(Linha.Bairro) Then Throw New Campo_Obrigatorio_Branco("Bairro")
        If C.OBRIGATORIO_CIDADE_ESTADO AndAlso String.IsNullOrWhiteSpace(Linha.Cidade) Then Throw New Campo_Obrigatorio_Branco("Cidade")
        If C.OBRIGATORIO_CIDADE_ESTADO AndAlso String.IsNullOrWhiteSpace(Linha.Estado) Then Throw New Campo_Obrigatorio_Branco("Estado")
        If C.OBRIGATORIO_TELEFONES AndAlso String.IsNullOrWhiteSpace(Linha.Fone_1) Then Throw New Campo_Obrigatorio_Branco("Telefones")
        If C.OBRIGATORIO_CLASSE_CLIENTE AndAlso Linha.Ordem_Classe = 0 Then Throw New Campo_Obrigatorio_Branco("Classe")
        If C.OBRIGATORIO_ENDERECO_ENTREGA AndAlso String.IsNullOrWhiteSpace(Linha.Endereco_Entr) Then Throw New Campo_Obrigatorio_Branco("Endereço Entrega")
    End Sub

    ''' <summary>Checks the row (Validar) and writes it, and its photo when it was read or changed.</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha IsNot Nothing Then
            Linha.Ordem_Classe = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Classe_Cli_For)
            Linha.Ordem_Conta_Cobranca = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Conta_Bancaria)
            Linha.Ordem_Operacao_Padrao_Entrada = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Op_Entrada)
            Linha.Ordem_Operacao_Padrao_Saida = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Op_Saida)
            Linha.Ordem_Transportadora = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Transportadora)
            Linha.Ordem_Vendedor = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Vendedor1)
            Linha.Ordem_Vendedor2 = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Vendedor2)
            Linha.Ordem_Tecnico = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Tecnico1)
            Linha.Ordem_Tecnico2 = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Tecnico2)
            Linha.Ordem_Filial = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Filial)
            Validar()
        End If
        MyBase.Gravar_Linha()
        If _Controlador_Fotos IsNot Nothing AndAlso _Controlador_Fotos.Linha IsNot Nothing AndAlso (_Controlador_Fotos.Linha.Ordem <> 0 OrElse Not String.IsNullOrEmpty(_Controlador_Fotos.Linha.Foto)) Then
            _Controlador_Fotos.Gravar(Linha.Ordem)
        End If
    End Sub

    Private _Controlador_Documentos_Autorizados_XML As Classe_Documentos_Autorizados_XML

    ''' <summary>Those authorised to download the NF-e XML of the row.</summary>
    Public ReadOnly Property Controlador_Documentos_Autorizados_XML As Classe_Documentos_Autorizados_XML
        Get
            If _Controlador_Documentos_Autorizados_XML Is Nothing Then _Controlador_Documentos_Autorizados_XML = New Classe_Documentos_Autorizados_XML("C")
            _Controlador_Documentos_Autorizados_XML.Ordem_Origem = If(Linha Is Nothing, 0, Linha.Ordem)
            Return _Controlador_Documentos_Autorizados_XML
        End Get
    End Property

    Private _Controlador_Busca_Permissoes As Classe_Cli_For_Busca_Permissoes

    ''' <summary>The permissions of the user on the search of the register (read on first use).</summary>
    Public ReadOnly Property Controlador_Busca_Permissoes As Classe_Cli_For_Busca_Permissoes
        Get
            If _Controlador_Busca_Permissoes Is Nothing Then _Controlador_Busca_Permissoes = New Classe_Cli_For_Busca_Permissoes(Ambiente.Usuario_Atual.Instancia.Ordem)
            Return _Controlador_Busca_Permissoes
        End Get
    End Property

    Private _Controlador_Credito As S9Classe_Dados(Of Cli_For_Ficha_Credito)

    ''' <summary>The credit form of the row (Cli_For_Ficha_Credito, kept under the customer's Ordem).</summary>
    Public ReadOnly Property Controlador_Credito As S9Classe_Dados(Of Cli_For_Ficha_Credito)
        Get
            If _Controlador_Credito Is Nothing Then _Controlador_Credito = New S9Classe_Dados(Of Cli_For_Ficha_Credito)(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Return _Controlador_Credito
        End Get
    End Property

    Private _Controlador_Mala As Classe_Cli_For_Mala

    ''' <summary>The mailing groups of the row (Acha_Mala_Direta lists them).</summary>
    Public ReadOnly Property Controlador_Mala As Classe_Cli_For_Mala
        Get
            If _Controlador_Mala Is Nothing Then _Controlador_Mala = New Classe_Cli_For_Mala
            Return _Controlador_Mala
        End Get
    End Property

    ''' <summary>Lists the mailing groups of the current row (Atualizar: read again from the database).</summary>
    Public Sub Acha_Mala_Direta(Optional Atualizar As Boolean = False)
        Controlador_Mala.Pesquisar(If(Linha Is Nothing, 0, Linha.Ordem), Atualizar)
    End Sub

    ''' <summary>
    ''' Puts the saved row on the mailing list (name, phone and address). Throws Campo_Incorreto when
    ''' the row is not saved or is on the list already.
    ''' </summary>
    Public Sub Inclui_Cliente_Mala_Direta()
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Mala Direta", "Grave o cadastro antes de incluí-lo na mala direta.")
        Dim Ordem = Linha.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID, False)
            Dim Mala = Contexto.Set(Of View_Mala_Direta_Manutencao)()
            If Mala.Any(Function(M) M.Ordem_Cli_For = Ordem) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Mala Direta", "Este registro já está na mala direta.")
            Mala.Add(New View_Mala_Direta_Manutencao With {.Ordem_Cli_For = Ordem, .Nome = Linha.Nome, .Telefone = Linha.Fone_1,
                     .Endereco = Linha.Endereco, .Bairro = Linha.Bairro, .Cidade = Linha.Cidade, .UF = Linha.Estado, .CEP = Linha.CEP})
            Contexto.SaveChanges()
        End Using
    End Sub

    Private _Linha_Pesquisa As Cli_For

    ''' <summary>The row picked in the search being edited on its own (the current row when none was picked).</summary>
    Public Property Linha_Pesquisa As Cli_For
        Get
            Return If(_Linha_Pesquisa, Linha)
        End Get
        Set(value As Cli_For)
            _Linha_Pesquisa = value
            Envia_Propriedade_Alterada("Linha_Pesquisa")
        End Set
    End Property

    ''' <summary>The code of another row named Nome (0 when none is).</summary>
    Public Function Busca_Nome_Repetido(Nome As String) As Long
        Nome = If(Nome, "").Trim()
        If Nome = "" Then Return 0
        Return Codigo_Outro_Cadastro(Function(C) C.Nome = Nome)
    End Function

    ''' <summary>The code of another row with the CPF (digits compared; 0 when none has it).</summary>
    Public Function Busca_CPF_Repetido(CPF As String) As Long
        Dim Digitos = JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(If(CPF, ""))
        If Digitos = "" Then Return 0
        Dim Ordem_Atual = If(Linha Is Nothing, 0, Linha.Ordem)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Outros = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(C) C.Ordem <> Ordem_Atual AndAlso C.CPF <> "").Select(Function(C) New With {C.Codigo, C.CPF}).ToList()
            Dim Outro = Outros.FirstOrDefault(Function(C) JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(C.CPF) = Digitos)
            Return If(Outro Is Nothing, 0, Codigo_Numerico(Outro.Codigo))
        End Using
    End Function

    Private Function Codigo_Outro_Cadastro(Condicao As Linq.Expressions.Expression(Of Func(Of Cli_For, Boolean))) As Long
        Dim Ordem_Atual = If(Linha Is Nothing, 0, Linha.Ordem)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Outro = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Condicao).FirstOrDefault(Function(C) C.Ordem <> Ordem_Atual)
            Return If(Outro Is Nothing, 0, Codigo_Numerico(Outro.Codigo))
        End Using
    End Function

    Private Shared Function Codigo_Numerico(Codigo As String) As Long
        Dim Valor As Long
        Long.TryParse(Codigo, Valor)
        Return Valor
    End Function

    Private _Data_Ultima_Compra As Date?
    Private _Valor_Ultima_Compra As Decimal

    ''' <summary>The date of the row's last purchase (Preenche_Dados_Ultima_Compra; Nothing when it has none).</summary>
    Public Property Data_Ultima_Compra As Date?
        Get
            Return _Data_Ultima_Compra
        End Get
        Set(value As Date?)
            SetProperty(_Data_Ultima_Compra, value)
        End Set
    End Property

    ''' <summary>The total of the row's last purchase.</summary>
    Public Property Valor_Ultima_Compra As Decimal
        Get
            Return _Valor_Ultima_Compra
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Ultima_Compra, value)
        End Set
    End Property

    ''' <summary>Reads the date and total of the row's last sale that was not deleted.</summary>
    Public Sub Preenche_Dados_Ultima_Compra()
        Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Ultima As Movimento = Nothing
        If Ordem <> 0 Then
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Ultima = Contexto.Set(Of Movimento)().AsNoTracking().
                    Where(Function(M) M.Ordem_Cli_For = Ordem AndAlso M.Entrada_Saida = Saida AndAlso Not M.Apagado).
                    OrderByDescending(Function(M) M.Data).ThenByDescending(Function(M) M.Ordem).FirstOrDefault()
            End Using
        End If
        Data_Ultima_Compra = If(Ultima Is Nothing, Nothing, Ultima.Data)
        Valor_Ultima_Compra = If(Ultima Is Nothing, 0, Ultima.Preco_Final_Somado)
    End Sub

    Private _Data_Cadastro As Date?
    Private _Funcionario_Cadastrou As String = ""

    ''' <summary>When the row was registered (Carrega_Dados_Funcionario_Cadastrou; Nothing when unknown).</summary>
    Public Property Data_Cadastro As Date?
        Get
            Return _Data_Cadastro
        End Get
        Set(value As Date?)
            SetProperty(_Data_Cadastro, value)
        End Set
    End Property

    ''' <summary>The nickname of the employee who registered the row ("" when unknown).</summary>
    Public Property Funcionario_Cadastrou As String
        Get
            Return _Funcionario_Cadastrou
        End Get
        Set(value As String)
            SetProperty(_Funcionario_Cadastrou, value)
        End Set
    End Property

    ''' <summary>
    ''' Reads when and by whom the row was registered, from the log the register writes when it saves a new
    ''' customer/supplier (module Clientes, action Inclusao, naming the record by its Ordem).
    ''' </summary>
    Public Sub Carrega_Dados_Funcionario_Cadastrou()
        Data_Cadastro = Nothing
        Funcionario_Cadastrou = ""
        Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
        If Ordem = 0 Then Exit Sub
        Dim Modulo = Funcoes_Util_Dados.Modulo_Log.Clientes.ToString()
        Dim Acao = Funcoes_Util_Dados.Tipo_Log.Inclusao.ToString()
        Dim Registro = "[Registro " & Ordem.ToString()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Inclusao = Contexto.Set(Of Log_Geral)().AsNoTracking().
                Where(Function(L) L.Modulo = Modulo AndAlso L.Acao = Acao AndAlso L.Descricao.Contains(Registro)).
                OrderBy(Function(L) L.Data_Hora).ToList().
                FirstOrDefault(Function(L) L.Descricao.Contains(Registro & " ") OrElse L.Descricao.Contains(Registro & "]"))
            If Inclusao Is Nothing Then Exit Sub
            Data_Cadastro = Inclusao.Data_Hora
            Dim Funcionario = Contexto.Set(Of Funcionarios)().AsNoTracking().FirstOrDefault(Function(F) F.Ordem = Inclusao.Ordem_Funcionario)
            If Funcionario IsNot Nothing Then Funcionario_Cadastrou = Funcionario.Apelido
        End Using
    End Sub

    ''' <summary>
    ''' Sets the property Propriedade of this controller to Valor, when it has one, and tells the screen it changed
    ''' (the register sends Foco_Aba, 0 to bring the focus back to its first tab).
    ''' </summary>
    Public Overloads Sub Envia_Propriedade_Alterada(Propriedade As String, Valor As Object)
        Dim Info = Me.GetType().GetProperty(Propriedade)
        If Info IsNot Nothing AndAlso Info.CanWrite Then Info.SetValue(Me, Valor, Nothing)
        Envia_Propriedade_Alterada(Propriedade)
    End Sub

    ''' <summary>The city typed for the main address, checked by VerificaCidadeCadastrada.</summary>
    Public Property Cidade As String

    ''' <summary>
    ''' Looks Cidade up among the registered cities of the row's state: the row keeps its key
    ''' (Ordem_Cidade, 0 when it is not registered). Returns whether it is registered.
    ''' </summary>
    Public Function VerificaCidadeCadastrada() As Boolean
        Controlador_Cidade_Cadastrais.VerificaCodigoIBGE(If(Cidade, Linha.Cidade), Linha.Estado)
        Linha.Ordem_Cidade = Controlador_Cidade_Cadastrais.Ordem_Cidade
        Return Linha.Ordem_Cidade <> 0
    End Function

    ''' <summary>
    ''' Looks up the city of the billing address (Cobranca) or of the delivery address (Entrega) among
    ''' the registered cities, apart from the main one; returns whether it is registered.
    ''' </summary>
    Public Function Verifica_Cidade_EntCob(Cobranca As Boolean, Optional Entrega As Boolean = False) As Boolean
        If Cobranca Then
            Controlador_Cidade_Cobranca.VerificaCodigoIBGE(Linha.Cidade_Cob, Linha.Estado_Cob)
            Return Controlador_Cidade_Cobranca.Ordem_Cidade <> 0
        End If
        Controlador_Cidade_Entrega.VerificaCodigoIBGE(Linha.Cidade_Entr, Linha.Estado_Entr)
        Return Controlador_Cidade_Entrega.Ordem_Cidade <> 0
    End Function

    ''' <summary>
    ''' Moves every customer/supplier of the seller Vendedor_Atual (first or second seller) to
    ''' Novo_Vendedor; returns how many registers changed.
    ''' </summary>
    Public Function Altera_Vendedor_Todos_Cli_For(Vendedor_Atual As Integer, Novo_Vendedor As Integer) As Integer
        If Vendedor_Atual = 0 OrElse Vendedor_Atual = Novo_Vendedor Then Return 0
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Cadastros = Contexto.Set(Of Cli_For)().Where(Function(C) C.Ordem_Vendedor = Vendedor_Atual OrElse C.Ordem_Vendedor2 = Vendedor_Atual).ToList()
            For Each Cadastro In Cadastros
                If Cadastro.Ordem_Vendedor = Vendedor_Atual Then Cadastro.Ordem_Vendedor = Novo_Vendedor
                If Cadastro.Ordem_Vendedor2 = Vendedor_Atual Then Cadastro.Ordem_Vendedor2 = Novo_Vendedor
            Next
            Contexto.SaveChanges()
            Return Cadastros.Count
        End Using
    End Function

    ''' <summary>Gives the saved row its first contact: itself, by its name and first phone.</summary>
    Public Sub Gravar_Primeiro_Contato()
        Controlador_Contatos.Nova_Linha(Linha.Ordem)
        Controlador_Contatos.Linha.Nome = Linha.Nome
        Controlador_Contatos.Linha.Telefone = Linha.Fone_1
        Controlador_Contatos.Gravar_Linha()
    End Sub

#Region "Filtros"
    Public Property Controlador_Filtro As Classe_Configuracoes_Filtros_Cli_For
        Get
            If _Controlador_Filtro Is Nothing Then Criar_Controlador_Filtros(_Nome_Tela)
            Return _Controlador_Filtro
        End Get
        Set(value As Classe_Configuracoes_Filtros_Cli_For)
            _Controlador_Filtro = value
            Envia_Propriedade_Alterada("Controlador_Filtro")
        End Set
    End Property

    ''' <summary>Reads the search filters the user stored for the screen Nome_Tela.</summary>
    Public Sub Criar_Controlador_Filtros(Nome_Tela As String)
        Controlador_Filtro = New Classe_Configuracoes_Filtros_Cli_For(Nome_Tela)
    End Sub

    ''' <summary>
    ''' Gives the search filters of its own, kept under Nome_Tela (the controller's screen when none is
    ''' given): started from those the user stored with Carregar, else from the defaults.
    ''' </summary>
    Public Sub Criar_Controlador_Filtros(Carregar As Boolean, Optional Nome_Tela As String = Nothing)
        Controlador_Filtro = New Classe_Configuracoes_Filtros_Cli_For(Carregar, If(Nome_Tela, _Nome_Tela))
    End Sub

    ''' <summary>Searches the rows whose name, nickname, code or document holds the text, within the filters.</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto_Pesquisa = If(Texto, "").Trim()
        If Controlador_Filtro.Registros_Pagina > 0 Then Qtde_Por_Pagina = Controlador_Filtro.Registros_Pagina
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return Filtrar(Contexto_Pesquisa.Set(Of Cli_For)(), _Texto_Pesquisa, Controlador_Filtro)
    End Function

    ''' <summary>The rows of Consulta that hold Texto and meet the filters, in name (or code) order.</summary>
    Public Shared Function Filtrar(Consulta As IQueryable(Of Cli_For), Texto As String, Filtro As Classe_Configuracoes_Filtros_Cli_For) As IQueryable(Of Cli_For)
        Dim Tipos = Filtro.Tipos_Selecionados()
        Consulta = Consulta.Where(Function(C) Tipos.Contains(C.Tipo))

        If Filtro.Filtra_Ativo_Inativo Then
            If Filtro.Ativo Then
                Consulta = Consulta.Where(Function(C) C.Status <> 0)
            Else
                Consulta = Consulta.Where(Function(C) C.Status = 0)
            End If
        End If

        If Filtro.Somente_Filial_Atual Then
            Dim Filial = Ordem_Filial_Atual()
            Consulta = Consulta.Where(Function(C) C.Ordem_Filial = Filial)
        End If

        Dim Cidade = Filtro.Cidade
        If Not String.IsNullOrEmpty(Cidade) Then Consulta = Consulta.Where(Function(C) C.Cidade = Cidade)
        Dim Estado = Filtro.UF
        If Not String.IsNullOrEmpty(Estado) Then Consulta = Consulta.Where(Function(C) C.Estado = Estado)

        Texto = If(Texto, "").Trim()
        If Texto <> "" Then
            If Filtro.Buscar_Apenas_Pelo_Inicio Then
                Consulta = Consulta.Where(Function(C) C.Nome.StartsWith(Texto) OrElse C.Apelido.StartsWith(Texto) OrElse C.Codigo = Texto)
            Else
                Consulta = Consulta.Where(Function(C) C.Nome.Contains(Texto) OrElse C.Apelido.Contains(Texto) OrElse C.Codigo = Texto OrElse C.CNPJ = Texto OrElse C.CPF = Texto)
            End If
        End If

        If Filtro.Ordenar_Codigo Then Return Consulta.OrderBy(Function(C) C.Codigo.Length).ThenBy(Function(C) C.Codigo)
        Return Consulta.OrderBy(Function(C) C.Nome).ThenBy(Function(C) C.Ordem)
    End Function
#End Region

#Region "Linha"
    ''' <summary>Another row becomes current: the code fields bound to the register show its choices (Gravar_Linha puts them back).</summary>
    Public Overrides Property Linha As Cli_For
        Get
            Return MyBase.Linha
        End Get
        Set(value As Cli_For)
            MyBase.Linha = value
            If value Is Nothing Then Exit Property
            Classe_ProdServ.Ler_Detalhe(Detalhe_Classe_Cli_For, value.Ordem_Classe)
            Classe_ProdServ.Ler_Detalhe(Detalhe_Conta_Bancaria, value.Ordem_Conta_Cobranca)
            Classe_ProdServ.Ler_Detalhe(Detalhe_Op_Entrada, value.Ordem_Operacao_Padrao_Entrada)
            Classe_ProdServ.Ler_Detalhe(Detalhe_Op_Saida, value.Ordem_Operacao_Padrao_Saida)
            Classe_ProdServ.Ler_Detalhe(Detalhe_Transportadora, value.Ordem_Transportadora)
            Classe_ProdServ.Ler_Detalhe(Detalhe_Vendedor1, value.Ordem_Vendedor)
            Classe_ProdServ.Ler_Detalhe(Detalhe_Vendedor2, value.Ordem_Vendedor2)
            Classe_ProdServ.Ler_Detalhe(Detalhe_Tecnico1, value.Ordem_Tecnico)
            Classe_ProdServ.Ler_Detalhe(Detalhe_Tecnico2, value.Ordem_Tecnico2)
            Classe_ProdServ.Ler_Detalhe(Detalhe_Filial, value.Ordem_Filial)
        End Set
    End Property

    ''' <summary>A new customer, active, with no code yet.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Tipo = "C"
        Linha.Status = 1
        Linha.Fisica_Juridica = "F"
    End Sub

    ''' <summary>
    ''' Reads the row of code Valor (of key Valor with Usar_Ordem), only an active one with
    ''' Somente_Ativos. When a row has the code but is not found so (an inactive one), Mensagem_Erro_Busca tells why;
    ''' a code no row has (a new customer's) gives no message.
    ''' </summary>
    Public Overloads Function Acha1(Valor As Long, Somente_Ativos As Boolean, Usar_Ordem As Boolean) As Boolean
        Dim Texto_Codigo = Valor.ToString()
        Dim Ordem = CInt(Valor)
        Mensagem_Erro_Busca = ""
        Dim Achou As Boolean
        If Usar_Ordem Then
            Achou = Acha1(Function(C) C.Ordem = Ordem AndAlso (Not Somente_Ativos OrElse Nao_Validar_Permissoes OrElse C.Status <> 0), Nothing, True)
        Else
            Achou = Acha1(Function(C) C.Codigo = Texto_Codigo AndAlso (Not Somente_Ativos OrElse Nao_Validar_Permissoes OrElse C.Status <> 0), Nothing, True)
        End If
        If Achou Then Carregar_Controladores_Utilizados()
        If Not Achou AndAlso Valor <> 0 AndAlso Contexto_Linha.Set(Of Cli_For)().Any(Function(C) (Usar_Ordem AndAlso C.Ordem = Ordem) OrElse (Not Usar_Ordem AndAlso C.Codigo = Texto_Codigo)) Then
            Mensagem_Erro_Busca = If(Somente_Ativos, "Nenhum cadastro ativo encontrado com o código " & Texto_Codigo & ".", "Nenhum cadastro encontrado com o código " & Texto_Codigo & ".")
        End If
        Return Achou
    End Function

    ''' <summary>The register's code box: reads the row of code Codigo (a code no row has, typed over a stored row, becomes a new row).</summary>
    Public Overloads Function Acha1_Codigo(Codigo As String) As Boolean
        Return Acha1_Codigo(Function(C) C.Codigo = Codigo, Nothing, True)
    End Function

    ''' <summary>Find any row, an inactive one too (the register's rules are not checked on finding it).</summary>
    Public Property Nao_Validar_Permissoes As Boolean

    ''' <summary>The lists of the row that Acha1 reads with it (a screen turns on those it shows).</summary>
    Public Property Utiliza_Controlador_Contatos As Boolean
    Public Property Utiliza_Controlador_Credito As Boolean
    Public Property Utiliza_Controlador_Efetuados As Boolean
    Public Property Utiliza_Controlador_Mala As Boolean
    Public Property Utiliza_Controlador_Documentos_Autorizados As Boolean

    Private Sub Carregar_Controladores_Utilizados()
        If Utiliza_Controlador_Contatos Then Acha_Contatos(True)
        If Utiliza_Controlador_Efetuados Then Controlador_Efetuados.Pesquisar(Linha.Ordem, True)
        If Utiliza_Controlador_Mala Then Controlador_Mala.Pesquisar(Linha.Ordem, True)
        If Utiliza_Controlador_Documentos_Autorizados Then Controlador_Documentos_Autorizados_XML.Pesquisar(Linha.Ordem, True)
    End Sub

    ''' <summary>
    ''' The code and name of another row that already uses Codigo ("" when none does).
    ''' </summary>
    Public Function Busca_Codigo_Repetido(Codigo As Object) As String
        Dim Texto_Codigo = Convert.ToString(Codigo).Trim()
        If Texto_Codigo = "" Then Return ""
        Dim Ordem_Atual = If(Linha Is Nothing, 0, Linha.Ordem)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Outro = Contexto.Set(Of Cli_For)().AsNoTracking().FirstOrDefault(Function(C) C.Codigo = Texto_Codigo AndAlso C.Ordem <> Ordem_Atual)
            If Outro Is Nothing Then Return ""
            Return Outro.Codigo & " - " & Outro.Nome
        End Using
    End Function

    ''' <summary>
    ''' Throws Campo_Incorreto when the code (0: the row's own) lies outside the code range the
    ''' settings give to the row's type.
    ''' </summary>
    Public Sub Verifica_Faixa_Codigo(Codigo As Long)
        If Codigo = 0 AndAlso Linha IsNot Nothing Then Long.TryParse(Linha.Codigo, Codigo)
        Dim Faixa = Configuracao.Faixa_Codigo(If(Linha Is Nothing, "", Linha.Tipo))
        Verificar_Faixa(Codigo, Faixa.Item1, Faixa.Item2)
    End Sub

    ''' <summary>Throws Campo_Incorreto when Codigo lies outside De..Ate (0 at either end: no limit there).</summary>
    Public Shared Sub Verificar_Faixa(Codigo As Long, De As Long, Ate As Long)
        If (De > 0 AndAlso Codigo < De) OrElse (Ate > 0 AndAlso Codigo > Ate) Then
            Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Código", "O código deve estar entre " & If(De > 0, De, 1) & " e " & If(Ate > 0, Ate.ToString(), "o maior código") & ", a faixa configurada para este tipo de cadastro.")
        End If
    End Sub

    ''' <summary>
    ''' Gives the new row the next free code of the range Minimo..Maximo (the greatest code used in
    ''' it plus one, or Minimo). Throws Campo_Incorreto when the range is full.
    ''' </summary>
    Public Sub Proximo_Codigo(Maximo As Long, Minimo As Long)
        Dim Maior = Minimo - 1
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            For Each Codigo In Contexto.Set(Of Cli_For)().AsNoTracking().Select(Function(C) C.Codigo).ToList()
                Dim Valor As Long
                If Long.TryParse(Codigo, Valor) AndAlso Valor >= Minimo AndAlso (Maximo <= 0 OrElse Valor <= Maximo) AndAlso Valor > Maior Then Maior = Valor
            Next
        End Using
        Dim Proximo = Math.Max(Maior + 1, Math.Max(Minimo, 1))
        If Maximo > 0 AndAlso Proximo > Maximo Then
            Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Código", "Não há código livre na faixa de " & Minimo & " a " & Maximo & ".")
        End If
        Linha.Codigo = Proximo.ToString()
    End Sub
#End Region

#Region "Detalhes"
    Private _Detalhe_Filial As Detalhes_Sub_Tabela(Of Filiais)
    Private _Detalhe_Vendedor1 As Detalhes_Sub_Tabela(Of Funcionarios)
    Private _Detalhe_Vendedor2 As Detalhes_Sub_Tabela(Of Funcionarios)
    Private _Detalhe_Tecnico1 As Detalhes_Sub_Tabela(Of Funcionarios)
    Private _Detalhe_Tecnico2 As Detalhes_Sub_Tabela(Of Funcionarios)

    ''' <summary>The branch of the row.</summary>
    Public ReadOnly Property Detalhe_Filial As Detalhes_Sub_Tabela(Of Filiais)
        Get
            If _Detalhe_Filial Is Nothing Then _Detalhe_Filial = New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Filial
        End Get
    End Property

    ''' <summary>The row's seller (Ordem_Vendedor).</summary>
    Public ReadOnly Property Detalhe_Vendedor1 As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            If _Detalhe_Vendedor1 Is Nothing Then _Detalhe_Vendedor1 = New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Nome", "Ordem", 0, Function(F) F.Vendedor)
            Return _Detalhe_Vendedor1
        End Get
    End Property

    ''' <summary>The row's second seller (Ordem_Vendedor2).</summary>
    Public ReadOnly Property Detalhe_Vendedor2 As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            If _Detalhe_Vendedor2 Is Nothing Then _Detalhe_Vendedor2 = New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Nome", "Ordem", 0, Function(F) F.Vendedor)
            Return _Detalhe_Vendedor2
        End Get
    End Property

    ''' <summary>The tax regimes the row may be of (the Adicionais tab's choice of Regime_Tributario, by code).</summary>
    Public ReadOnly Property Lista_Regime_Tributario As List(Of JaltaRio_Funcoes.Enum_Combo)
        Get
            Return JaltaRio_Funcoes.Ex_Enumeradores.Listar(Of Enumerador.Tipos_Regime_Tributario)(Nothing).Select(Function(R) New JaltaRio_Funcoes.Enum_Combo(R.Valor, CStr(R.Codigo), R.Nome, Nothing)).ToList()
        End Get
    End Property

    ''' <summary>The row's technician (Ordem_Tecnico).</summary>
    Public ReadOnly Property Detalhe_Tecnico1 As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            If _Detalhe_Tecnico1 Is Nothing Then _Detalhe_Tecnico1 = New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Nome", "Ordem", 0, Function(F) F.Tecnico)
            Return _Detalhe_Tecnico1
        End Get
    End Property

    ''' <summary>The row's second technician (Ordem_Tecnico2).</summary>
    Public ReadOnly Property Detalhe_Tecnico2 As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            If _Detalhe_Tecnico2 Is Nothing Then _Detalhe_Tecnico2 = New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Nome", "Ordem", 0, Function(F) F.Tecnico)
            Return _Detalhe_Tecnico2
        End Get
    End Property
    Private _Detalhe_Pais_Cob As Detalhes_Sub_Tabela(Of Paises)
    Private _Detalhe_Pais_Entr As Detalhes_Sub_Tabela(Of Paises)

    ''' <summary>The country of the row's billing address.</summary>
    Public ReadOnly Property Detalhe_Pais_Cob As Detalhes_Sub_Tabela(Of Paises)
        Get
            If _Detalhe_Pais_Cob Is Nothing Then _Detalhe_Pais_Cob = New Detalhes_Sub_Tabela(Of Paises)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Pais_Cob
        End Get
    End Property

    ''' <summary>The country of the row's delivery address.</summary>
    Public ReadOnly Property Detalhe_Pais_Entr As Detalhes_Sub_Tabela(Of Paises)
        Get
            If _Detalhe_Pais_Entr Is Nothing Then _Detalhe_Pais_Entr = New Detalhes_Sub_Tabela(Of Paises)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Pais_Entr
        End Get
    End Property

    Private _Detalhe_Paises As Detalhes_Sub_Tabela(Of Paises, Cli_For)

    ''' <summary>The country of the row.</summary>
    Public ReadOnly Property Detalhe_Paises As Detalhes_Sub_Tabela(Of Paises, Cli_For)
        Get
            If _Detalhe_Paises Is Nothing Then _Detalhe_Paises = New Detalhes_Sub_Tabela(Of Paises, Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Paises
        End Get
    End Property

    Private _Detalhe_Classe_Cli_For As Detalhes_Sub_Tabela(Of Cli_For_Classes)

    ''' <summary>The class (category) of the customer.</summary>
    Public ReadOnly Property Detalhe_Classe_Cli_For As Detalhes_Sub_Tabela(Of Cli_For_Classes)
        Get
            If _Detalhe_Classe_Cli_For Is Nothing Then _Detalhe_Classe_Cli_For = New Detalhes_Sub_Tabela(Of Cli_For_Classes)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Classe_Cli_For
        End Get
    End Property

    Private _Detalhe_Conta_Bancaria As Detalhes_Sub_Tabela(Of Contas_Bancarias)

    ''' <summary>The bank account the row's bills are collected by.</summary>
    Public ReadOnly Property Detalhe_Conta_Bancaria As Detalhes_Sub_Tabela(Of Contas_Bancarias)
        Get
            If _Detalhe_Conta_Bancaria Is Nothing Then _Detalhe_Conta_Bancaria = New Detalhes_Sub_Tabela(Of Contas_Bancarias)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Detalhe_Conta_Bancaria
        End Get
    End Property

    Private _Detalhe_Transportadora As Detalhes_Sub_Tabela(Of Frete)

    ''' <summary>The row's usual carrier (Ordem_Transportadora, a Frete of transport type "T").</summary>
    Public ReadOnly Property Detalhe_Transportadora As Detalhes_Sub_Tabela(Of Frete)
        Get
            If _Detalhe_Transportadora Is Nothing Then _Detalhe_Transportadora = New Detalhes_Sub_Tabela(Of Frete)(Conexao, "Codigo", "Nome", "Ordem", 0, Function(F) F.Tipo_Transporte = "T")
            Return _Detalhe_Transportadora
        End Get
    End Property

    Private _Detalhe_Op_Saida As Detalhes_Sub_Tabela(Of Operacoes)

    ''' <summary>The default exit operation of the row.</summary>
    Public ReadOnly Property Detalhe_Op_Saida As Detalhes_Sub_Tabela(Of Operacoes)
        Get
            If _Detalhe_Op_Saida Is Nothing Then _Detalhe_Op_Saida = New Detalhes_Sub_Tabela(Of Operacoes)(Conexao, "Codigo", "Nome", "Ordem", 0, Function(O) O.Entrada_Saida = "S")
            Return _Detalhe_Op_Saida
        End Get
    End Property

    Private _Detalhe_Op_Entrada As Detalhes_Sub_Tabela(Of Operacoes)

    ''' <summary>The default entry operation of the row.</summary>
    Public ReadOnly Property Detalhe_Op_Entrada As Detalhes_Sub_Tabela(Of Operacoes)
        Get
            If _Detalhe_Op_Entrada Is Nothing Then _Detalhe_Op_Entrada = New Detalhes_Sub_Tabela(Of Operacoes)(Conexao, "Codigo", "Nome", "Ordem", 0, Function(O) O.Entrada_Saida = "E")
            Return _Detalhe_Op_Entrada
        End Get
    End Property
#End Region

#Region "Cadastro do funcionário como fornecedor"
    ''' <summary>Reads the settings of the register anew (the employees screen does it before it makes an employee's register).</summary>
    Public Sub Instanciar_Configuracoes_Cli_For()
        _Configuracao = New Classe_Cli_For_Configuracoes
    End Sub

    ''' <summary>
    ''' Makes the customer/supplier register of the employee (type "U", employee) from his name, document and address,
    ''' with the code Codigo when Informar_Codigo, otherwise the next free code of that type's range; the new row stays
    ''' in Linha.
    ''' </summary>
    Public Sub Gravar_Funcionario_Cli_For(Funcionario As Funcionarios, Informar_Codigo As Boolean, Codigo As Long)
        If Funcionario Is Nothing OrElse String.IsNullOrWhiteSpace(Funcionario.Nome) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Nome", "Informe o nome do funcionário antes de cadastrá-lo como fornecedor.")
        Gravar_Cadastro_Proprio("U", Informar_Codigo, Codigo,
                                Sub(C)
                                    C.Nome = Funcionario.Nome
                                    C.CPF = Funcionario.CPF
                                    C.Endereco = Funcionario.Endereco
                                    C.Bairro = Funcionario.Bairro
                                    C.Cidade = Funcionario.Cidade
                                    C.Estado = Funcionario.Estado
                                    C.CEP = Funcionario.CEP
                                End Sub)
    End Sub

    ''' <summary>
    ''' Makes the customer register of the branch (a company: its name, CNPJ, IE and address), with the code Codigo
    ''' when Informar_Codigo, otherwise the next free customer code; the new row stays in Linha.
    ''' </summary>
    Public Sub Gravar_Filial_Cli_For(Filial As Filiais, Informar_Codigo As Boolean, Codigo As Long)
        If Filial Is Nothing OrElse String.IsNullOrWhiteSpace(Filial.Nome) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Nome", "Informe o nome da filial antes de cadastrá-la como cliente.")
        Gravar_Cadastro_Proprio("C", Informar_Codigo, Codigo,
                                Sub(C)
                                    C.Nome = Filial.Nome
                                    C.Fisica_Juridica = "J"
                                    C.CNPJ = Filial.CNPJ
                                    C.Endereco = Filial.Endereco
                                    C.Bairro = Filial.Bairro
                                    C.Cidade = Filial.Cidade
                                    C.Estado = Filial.UF
                                    C.CEP = Filial.CEP
                                End Sub)
    End Sub

    ''' <summary>A new register of type Tipo filled by Preencher, with the code given (checked) or the next free one of the type's range.</summary>
    Private Sub Gravar_Cadastro_Proprio(Tipo As String, Informar_Codigo As Boolean, Codigo As Long, Preencher As Action(Of Cli_For))
        Nova_Linha()
        Linha.Tipo = Tipo
        Preencher(Linha)
        ' Gravar_Linha writes the branch of the branch box, which no screen of these records fills: the current branch.
        Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem
        Dim Faixa = Configuracao.Faixa_Codigo(Tipo)
        If Informar_Codigo Then
            If Codigo <= 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Código", "Informe o código do cadastro.")
            Verificar_Faixa(Codigo, Faixa.Item1, Faixa.Item2)
            Linha.Codigo = Codigo.ToString()
            Dim Repetido = Busca_Codigo_Repetido(Linha.Codigo)
            If Repetido <> "" Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Código", "O código já é usado por " & Repetido & ".")
        Else
            Proximo_Codigo(Faixa.Item2, Faixa.Item1)
        End If
        Gravar_Linha()
    End Sub
#End Region

End Class

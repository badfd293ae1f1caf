Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The customers and suppliers register report. Tipo_Relatorio chooses who is listed: customers, prospects (customers
''' with no sale ever), suppliers or employees. Filters: one register (Detalhe_Cli_For), active or inactive, natural or
''' legal person, blocked or not, class, seller, mailing group, neighbourhood, city and state, and the customers who
''' bought in a period (and branch). chk_Dados prints the document and address, chk_Contatos the first contact's
''' telephone and e-mail, chk_Credito the credit limit and Imprime_Ultima_Compra the date of the last purchase (in the
''' branch chosen, all when none). Pesquisar_Cliente_Fornecedor_Relatorio_Normal reads them and raises
''' Pesquisa_Concluida; Abrir_Relatorios prints them in the order chosen.
''' </summary>
Public Class Classe_Cli_For_Relatorio
    Inherits BindableBase

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Cli_For_Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo_Mala As New Detalhes_Sub_Tabela(Of Grupos_Mala)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Filial_Ultima_Compra As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Filial_Cliente As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Filial_Clientes_Que_Compram As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Filial_Filtro_Que_Nao_Compram As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The kinds of report: who is listed.</summary>
    Public ReadOnly Property Lista_Tipo_Relatorio As New List(Of Enum_Combo) From {
        New Enum_Combo(Tipo_Relatorio_Tipo_Cliente_Fornecedor.Clientes_Normal, "C", "Clientes", Nothing),
        New Enum_Combo(Tipo_Relatorio_Tipo_Cliente_Fornecedor.Clientes_Prospect, "P", "Clientes sem compra (prospecção)", Nothing),
        New Enum_Combo(Tipo_Relatorio_Tipo_Cliente_Fornecedor.Clientes_Fornecedores, "F", "Fornecedores", Nothing),
        New Enum_Combo(Tipo_Relatorio_Tipo_Cliente_Fornecedor.Clientes_Funcionarios, "U", "Funcionários", Nothing)}

    Private _Tipo_Relatorio As Tipo_Relatorio_Tipo_Cliente_Fornecedor = Tipo_Relatorio_Tipo_Cliente_Fornecedor.Clientes_Normal
    Public Property Tipo_Relatorio As Tipo_Relatorio_Tipo_Cliente_Fornecedor
        Get
            Return _Tipo_Relatorio
        End Get
        Set(value As Tipo_Relatorio_Tipo_Cliente_Fornecedor)
            SetProperty(_Tipo_Relatorio, value)
        End Set
    End Property

    Public ReadOnly Property Lista_Atividade As New List(Of String) From {"Todos", "Ativos", "Inativos"}
    Public Property Atividade As String = "Ativos"

    Public ReadOnly Property Lista_Fisica_Juridica As New List(Of String) From {"Todas", "Física", "Jurídica"}
    Public Property Fisica_Juridica As String = "Todas"

    Public ReadOnly Property Lista_Bloqueio As New List(Of String) From {"Todos", "Desbloqueados", "Bloqueados"}
    Public Property Bloqueio As String = "Todos"

    Public ReadOnly Property Lista_Ordem As New List(Of String) From {"Nome", "Código", "Cidade"}
    Public Property Ordem As String = "Nome"

    Public Property chk_Dados As Boolean
    Public Property chk_Contatos As Boolean
    Public Property chk_Credito As Boolean
    Public Property Imprime_Ultima_Compra As Boolean

    Public Property Valor_Bairro As String
    Public Property Valor_Cidade As String
    Public Property Valor_Estado As String

    Private _Lista_Estados As List(Of String)
    ''' <summary>The states the registers hold (read on first use).</summary>
    Public ReadOnly Property Lista_Estados As List(Of String)
        Get
            If _Lista_Estados Is Nothing Then
                Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    _Lista_Estados = Contexto.Set(Of Cli_For)().Where(Function(C) C.Estado IsNot Nothing AndAlso C.Estado <> "").
                                     Select(Function(C) C.Estado).Distinct().OrderBy(Function(E) E).ToList()
                End Using
                _Lista_Estados.Insert(0, "")
            End If
            Return _Lista_Estados
        End Get
    End Property

    ''' <summary>Only the customers who bought in this period (and in the branch Detalhe_Filial_Clientes_Que_Compram).</summary>
    Public Property Data_Compraram_Inicial As Date?
    Public Property Data_Compraram_Final As Date?
    ''' <summary>The period chooses the customers who did not buy in it (Não) instead of those who did.</summary>
    Public Property Nao_Compraram As Boolean

    ''' <summary>The advanced page: only the registers included in this period (by the register's log) and in the branch Detalhe_Filial_Cliente.</summary>
    Public Property DataHoraCadastro_De As Date?
    Public Property DataHoraCadastro_Ate As Date?
    ''' <summary>Only those who bought or sold from this date on (the option set: those who did not; with no date, never).</summary>
    Public Property CliQueCompraram_Inicial As Date?
    Public Property Clientes_Que_Nao_Compraram_E_Ainda_Nao_Venderam As Boolean

    ''' <summary>The registers read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Cli_For_Relatorio)


    ''' <summary>The code of the registers' type each kind of report lists.</summary>
    Public Shared Function Tipo_Cadastro(Tipo As Tipo_Relatorio_Tipo_Cliente_Fornecedor) As String
        Select Case Tipo
            Case Tipo_Relatorio_Tipo_Cliente_Fornecedor.Clientes_Fornecedores : Return "F"
            Case Tipo_Relatorio_Tipo_Cliente_Fornecedor.Clientes_Funcionarios : Return "U"
            Case Else : Return "C"
        End Select
    End Function

    ''' <summary>The purchase period is given whole or not at all, the final date not before the initial one.</summary>
    Public Sub Validar()
        If DataHoraCadastro_De.HasValue AndAlso Not DataHoraCadastro_Ate.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
        If DataHoraCadastro_Ate.HasValue AndAlso Not DataHoraCadastro_De.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
        If DataHoraCadastro_De.HasValue AndAlso DataHoraCadastro_Ate.Value.Date < DataHoraCadastro_De.Value.Date Then Throw New Campo_Incorreto("Data Inicial", "A data inicial não pode ser posterior à data final.")
        If Data_Compraram_Inicial.HasValue AndAlso Not Data_Compraram_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final Compra Cliente", "O campo 'Data Final' deve ser preenchido.")
        If Data_Compraram_Final.HasValue AndAlso Not Data_Compraram_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial Compra Cliente", "O campo 'Data Inicial' deve ser preenchido.")
        If Data_Compraram_Inicial.HasValue AndAlso Data_Compraram_Final.Value.Date < Data_Compraram_Inicial.Value.Date Then
            Throw New Campo_Obrigatorio_Branco("Data Final Compra Cliente", "A data final não pode ser anterior à data inicial.")
        End If
    End Sub

    ''' <summary>
    ''' Validates the filters and reads the registers (Lista), with the contacts, credit and document data when asked;
    ''' Pesquisa_Concluida follows (with the error, if any).
    ''' </summary>
    Public Sub Pesquisar_Cliente_Fornecedor_Relatorio_Normal(Contatos As Boolean, Credito As Boolean, Dados As Boolean)
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Dim Tipo = Tipo_Cadastro(Tipo_Relatorio), Prospeccao = (Tipo_Relatorio = Tipo_Relatorio_Tipo_Cliente_Fornecedor.Clientes_Prospect)
            Dim Saida = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
            Dim Cadastro = Chave_Filtro(Detalhe_Cli_For), Vendedor = Chave_Filtro(Detalhe_Cli_For_Vendedor), Classe = Chave_Filtro(Detalhe_Classe)
            Dim Grupo = Chave_Filtro(Detalhe_Grupo_Mala), Filial_Compra = Chave_Filtro(Detalhe_Filial_Clientes_Que_Compram)
            Dim Filial_Ultima = Chave_Filtro(Detalhe_Filial_Ultima_Compra)
            Dim Bairro = If(Valor_Bairro, "").Trim(), Cidade = If(Valor_Cidade, "").Trim(), Estado = If(Valor_Estado, "").Trim()
            Dim Fisica = If(Fisica_Juridica = "Física", "F", If(Fisica_Juridica = "Jurídica", "J", ""))
            Dim Compra_Inicio = Data_Compraram_Inicial, Compra_Fim = If(Data_Compraram_Final.HasValue, Data_Compraram_Final.Value.Date.AddDays(1), CType(Nothing, Date?))
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Saidas = Sem_Orcamentos(Contexto.Set(Of Movimento)()).Where(Function(M) M.Entrada_Saida = Saida AndAlso Not M.Apagado)
                Dim Consulta = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(C) C.Tipo = Tipo)
                If Cadastro <> 0 Then Consulta = Consulta.Where(Function(C) C.Ordem = Cadastro)
                If Atividade = "Ativos" Then Consulta = Consulta.Where(Function(C) C.Status <> 0)
                If Atividade = "Inativos" Then Consulta = Consulta.Where(Function(C) C.Status = 0)
                If Fisica <> "" Then Consulta = Consulta.Where(Function(C) C.Fisica_Juridica = Fisica)
                If Bloqueio = "Bloqueados" Then Consulta = Consulta.Where(Function(C) C.Bloqueado)
                If Bloqueio = "Desbloqueados" Then Consulta = Consulta.Where(Function(C) Not C.Bloqueado)
                If Vendedor <> 0 Then Consulta = Consulta.Where(Function(C) C.Ordem_Vendedor = Vendedor OrElse C.Ordem_Vendedor2 = Vendedor)
                If Classe <> 0 Then Consulta = Consulta.Where(Function(C) C.Ordem_Classe = Classe)
                Dim Grupos_Mala = Contexto.Set(Of View_Cli_For_Grupos_Mala)()
                If Grupo <> 0 Then Consulta = Consulta.Where(Function(C) Grupos_Mala.Any(Function(G) G.Ordem_Cli_For = C.Ordem AndAlso G.Ordem_Grupo_Mala = Grupo))
                If Bairro <> "" Then Consulta = Consulta.Where(Function(C) C.Bairro = Bairro)
                If Cidade <> "" Then Consulta = Consulta.Where(Function(C) C.Cidade = Cidade)
                If Estado <> "" Then Consulta = Consulta.Where(Function(C) C.Estado = Estado)
                Dim Filial_Cadastro = Chave_Filtro(Detalhe_Filial_Cliente)
                If Filial_Cadastro <> 0 Then Consulta = Consulta.Where(Function(C) C.Ordem_Filial = Filial_Cadastro)
                If DataHoraCadastro_De.HasValue Then
                    Dim Cadastrados = Incluidos(Contexto, DataHoraCadastro_De.Value.Date, DataHoraCadastro_Ate.Value.Date.AddDays(1))
                    Consulta = Consulta.Where(Function(C) Cadastrados.Contains(C.Ordem))
                End If
                If CliQueCompraram_Inicial.HasValue OrElse Clientes_Que_Nao_Compraram_E_Ainda_Nao_Venderam Then
                    Dim Movimentos = Sem_Orcamentos(Contexto.Set(Of Movimento)()).Where(Function(M) Not M.Apagado), Moveram = Not Clientes_Que_Nao_Compraram_E_Ainda_Nao_Venderam
                    If CliQueCompraram_Inicial.HasValue Then
                        Dim Desde = CliQueCompraram_Inicial.Value.Date
                        Movimentos = Movimentos.Where(Function(M) M.Data >= Desde)
                    End If
                    Dim Filial_Movimento = Chave_Filtro(Detalhe_Filial_Filtro_Que_Nao_Compram)
                    If Filial_Movimento <> 0 Then Movimentos = Movimentos.Where(Function(M) M.Ordem_Filial = Filial_Movimento)
                    Consulta = Consulta.Where(Function(C) Movimentos.Any(Function(M) M.Ordem_Cli_For = C.Ordem) = Moveram)
                End If
                If Prospeccao Then Consulta = Consulta.Where(Function(C) Not Saidas.Any(Function(M) M.Ordem_Cli_For = C.Ordem))
                If Compra_Inicio.HasValue Then
                    Dim Inicio = Compra_Inicio.Value.Date, Fim = Compra_Fim.Value, Compraram = Not Nao_Compraram
                    Consulta = Consulta.Where(Function(C) Saidas.Any(Function(M) M.Ordem_Cli_For = C.Ordem AndAlso M.Data >= Inicio AndAlso M.Data < Fim AndAlso
                                                                         (Filial_Compra = 0 OrElse M.Ordem_Filial = Filial_Compra)) = Compraram)
                End If
                Dim Lidos = Consulta.Select(Function(C) New With {C.Ordem, C.Codigo, C.Nome, C.Status, C.Bloqueado, C.CPF, C.CNPJ, C.Endereco, C.Numero, C.Bairro,
                                                                   C.Cidade, C.Estado, C.CEP, C.Limite_Credito}).ToList()
                Dim Ordens = Lidos.Select(Function(C) C.Ordem).ToList()
                Dim Contatos_Lidos As New Dictionary(Of Integer, Cli_For_Contatos)
                If Contatos Then
                    For Each Contato In Contexto.Set(Of Cli_For_Contatos)().AsNoTracking().Where(Function(X) Ordens.Contains(X.Ordem_Cli_For)).OrderBy(Function(X) X.Ordem).ToList()
                        If Not Contatos_Lidos.ContainsKey(Contato.Ordem_Cli_For) Then Contatos_Lidos(Contato.Ordem_Cli_For) = Contato
                    Next
                End If
                Dim Ultimas As New Dictionary(Of Integer, Date?)
                If Imprime_Ultima_Compra Then
                    For Each Ultima In Saidas.Where(Function(M) Ordens.Contains(M.Ordem_Cli_For) AndAlso (Filial_Ultima = 0 OrElse M.Ordem_Filial = Filial_Ultima)).
                                              GroupBy(Function(M) M.Ordem_Cli_For).Select(Function(G) New With {G.Key, .Data = G.Max(Function(M) M.Data)}).ToList()
                        Ultimas(Ultima.Key) = Ultima.Data
                    Next
                End If
                Lista = Lidos.Select(Function(C)
                                         Dim Contato As Cli_For_Contatos = Nothing
                                         Contatos_Lidos.TryGetValue(C.Ordem, Contato)
                                         Return New Linha_Cli_For_Relatorio With {
                                             .Codigo = C.Codigo, .Nome = C.Nome, .Situacao = If(C.Status = 0, "Inativo", "Ativo") & If(C.Bloqueado, " (bloqueado)", ""),
                                             .Documento = If(Dados, If(String.IsNullOrWhiteSpace(C.CNPJ), C.CPF, C.CNPJ), ""),
                                             .Endereco = If(Dados, String.Join(", ", {C.Endereco, C.Numero, C.Bairro}.Where(Function(T) Not String.IsNullOrWhiteSpace(T))), ""),
                                             .Cidade = If(String.IsNullOrWhiteSpace(C.Estado), C.Cidade, C.Cidade & "/" & C.Estado), .CEP = If(Dados, C.CEP, ""),
                                             .Telefone = If(Contato Is Nothing, "", Contato.Telefone), .Email = If(Contato Is Nothing, "", Contato.Email),
                                             .Limite_Credito = If(Credito, C.Limite_Credito, 0D),
                                             .Ultima_Compra = If(Ultimas.ContainsKey(C.Ordem), Ultimas(C.Ordem), Nothing)}
                                     End Function).ToList()
            End Using
            Select Case Ordem
                Case "Código" : Lista = Lista.OrderBy(Function(L) If(L.Codigo, "").Length).ThenBy(Function(L) L.Codigo).ToList()
                Case "Cidade" : Lista = Lista.OrderBy(Function(L) L.Cidade).ThenBy(Function(L) L.Nome).ToList()
                Case Else : Lista = Lista.OrderBy(Function(L) L.Nome).ToList()
            End Select
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>The registers whose inclusion the register's log (module Clientes, action Inclusao, "[Registro N") dates from Inicio to before Fim.</summary>
    Private Shared Function Incluidos(Contexto As S9DbContext, Inicio As Date, Fim As Date) As List(Of Integer)
        Dim Modulo = Funcoes_Util_Dados.Modulo_Log.Clientes.ToString(), Acao = Funcoes_Util_Dados.Tipo_Log.Inclusao.ToString()
        Return Contexto.Set(Of Log_Geral)().AsNoTracking().Where(Function(L) L.Modulo = Modulo AndAlso L.Acao = Acao AndAlso L.Data_Hora >= Inicio AndAlso L.Data_Hora < Fim).
               Select(Function(L) L.Descricao).ToList().Select(Function(D) Text.RegularExpressions.Regex.Match(If(D, ""), "\[Registro (\d+)[ \]]")).
               Where(Function(R) R.Success).Select(Function(R) CInt(R.Groups(1).Value)).Distinct().ToList()
    End Function

    ''' <summary>Prints the registers read, with the columns the options asked for.</summary>
    Public Sub Abrir_Relatorios()
        Dim Titulo = Lista_Tipo_Relatorio.Where(Function(T) CType(T.Valor, Tipo_Relatorio_Tipo_Cliente_Fornecedor) = Tipo_Relatorio).Select(Function(T) T.Nome).FirstOrDefault()
        Dim Modelo As New Modelo_Relatorio("Relatório de " & Titulo) With {.Paisagem = chk_Dados OrElse chk_Contatos}
        Modelo.Coluna("Codigo", "Código").Coluna("Nome", "Nome").Coluna("Situacao", "Situação")
        If chk_Dados Then Modelo.Coluna("Documento", "CPF/CNPJ").Coluna("Endereco", "Endereço")
        Modelo.Coluna("Cidade", "Cidade")
        If chk_Dados Then Modelo.Coluna("CEP", "CEP")
        If chk_Contatos Then Modelo.Coluna("Telefone", "Telefone").Coluna("Email", "E-mail")
        If chk_Credito Then Modelo.Coluna("Limite_Credito", "Limite de Crédito", "N2")
        If Imprime_Ultima_Compra Then Modelo.Coluna("Ultima_Compra", "Última Compra", "dd/MM/yyyy")
        Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Modelo.Filtro("Cadastro", Detalhe_Cli_For.Valor_Detalhe)
        Modelo.Filtro("Situação", Atividade)
        Modelo.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Modelo.Filtro("Vendedor", Detalhe_Cli_For_Vendedor.Valor_Detalhe)
        Modelo.Filtro("Grupo de Mala Direta", Detalhe_Grupo_Mala.Valor_Detalhe)
        Modelo.Filtro("Cidade", Valor_Cidade)
        Modelo.Filtro("Estado", Valor_Estado)
        Modelo.Filtro("Filial", Detalhe_Filial_Cliente.Valor_Detalhe)
        If DataHoraCadastro_De.HasValue Then Modelo.Filtro("Cadastrados de", DataHoraCadastro_De.Value.ToString("dd/MM/yyyy") & " a " & DataHoraCadastro_Ate.Value.ToString("dd/MM/yyyy"))
        If Data_Compraram_Inicial.HasValue Then Modelo.Filtro(If(Nao_Compraram, "Não compraram de", "Compraram de"), Data_Compraram_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Compraram_Final.Value.ToString("dd/MM/yyyy"))
        Relatorio.Aplica_Imagem(Modelo.Imagem, Modelo.Imagem.Location, Modelo.Imagem.Size)
        Relatorio.Abrir(Lista, Modelo)
    End Sub

End Class

Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The mailing selection: the customers and suppliers that pass the filters chosen (branch, mailing group,
''' city and state, person or company, class, seller, open receivables due in a period, purchases in a period or none
''' since a date, products bought or products of the classes, families ... listed) are written to the mailing list
''' (View_Mala_Direta_Manutencao), one row per customer or per contact as chosen, and their e-mails gathered in Emails.
''' </summary>
Public Class Classe_Mala_Direta_Selecao
    Inherits BindableBase

    ''' <summary>A product grouping of the filter list: its kind (Tipo, the code of Tipos_Produtos_Tipos) and row.</summary>
    Public Class Valores
        Inherits BindableBase

        Public Property Ordem As Integer
        Public Property Codigo As Integer
        Public Property Nome As String = ""
        Public Property Tipo As Integer

        Public ReadOnly Property Codigo_Nome As String
            Get
                Return If(Codigo = 0, "", Codigo & " - " & Nome)
            End Get
        End Property
    End Class

    ''' <summary>The lists and place the selection is narrowed by.</summary>
    Public Class Selecao
        Inherits BindableBase

        Private _Cidade As String = ""
        Private _Estado As String = ""

        Public Property Cidade As String
            Get
                Return _Cidade
            End Get
            Set(value As String)
                SetProperty(_Cidade, If(value, ""))
            End Set
        End Property

        Public Property Estado As String
            Get
                Return _Estado
            End Get
            Set(value As String)
                SetProperty(_Estado, If(value, ""))
            End Set
        End Property

        ''' <summary>Only who bought one of these products.</summary>
        Public ReadOnly Property Lista_Produtos As New ObservableCollection(Of Prod_Serv_Busca)

        ''' <summary>Only who bought a product of one of these groupings.</summary>
        Public ReadOnly Property Lista_Tipos_Filtros As New ObservableCollection(Of Valores)
    End Class

    ''' <summary>How the contacts of a customer become rows.</summary>
    Public Enum Contatos_Selecao
        Primeiro_Contato
        Sem_Contato
        Todos_Contatos
    End Enum

    ''' <summary>Which purchases a customer must have.</summary>
    Public Enum Compras_Selecao
        Todos
        Sem_Compras
        Com_Compras
    End Enum

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Compras As Compras_Selecao
        Get
            Return If(Sem_Compras, Compras_Selecao.Sem_Compras, If(Com_Compras, Compras_Selecao.Com_Compras, Compras_Selecao.Todos))
        End Get
    End Property

    Public ReadOnly Property Contatos As Contatos_Selecao
        Get
            Return If(Sem_Contato, Contatos_Selecao.Sem_Contato, If(Todos_Os_Contatos, Contatos_Selecao.Todos_Contatos, Contatos_Selecao.Primeiro_Contato))
        End Get
    End Property

    Public ReadOnly Property Controlador_Selecao As New Selecao
    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo_Interesse As New Detalhes_Sub_Tabela(Of Grupos_Mala, Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For_Classes, Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios, Cli_For)(Conexao, "Codigo", "Apelido", "Ordem")

    Private _Tipo As Tipos_Produtos_Tipos = Tipos_Produtos_Tipos.Nenhum
    Private _Tipo_Filtro As New Valores
    Private _Qtd_Registros As Integer
    Private _Emails As String = ""

#Region "Filtros"
    ''' <summary>"F" persons or "J" companies only; empty: both.</summary>
    Public Property Fisica_Juridica As String = ""
    Public Property Possui_Contas_Receber As Boolean
    Public Property Vencimento_Inicial As Date?
    Public Property Vencimento_Final As Date?
    ''' <summary>Only who bought nothing since Data_Sem_Compras.</summary>
    Public Property Sem_Compras As Boolean
    ''' <summary>Only who bought between Data_Com_Compras_Inicial and Data_Com_Compras_Final (neither: all).</summary>
    Public Property Com_Compras As Boolean
    Public Property Data_Sem_Compras As Date?
    Public Property Data_Com_Compras_Inicial As Date?
    Public Property Data_Com_Compras_Final As Date?
    ''' <summary>One row per customer, with its own name (neither this nor Todos_Os_Contatos: its first contact).</summary>
    Public Property Sem_Contato As Boolean
    ''' <summary>One row per contact.</summary>
    Public Property Todos_Os_Contatos As Boolean
    Public Property Apenas_Contatos_Com_Email As Boolean
    ''' <summary>The kind of e-mail (Cli_For_Contatos.Tipo_Email) taken for a customer's row; empty: any.</summary>
    Public Property Tipo_Contato_Preferencial As String = ""
    ''' <summary>Only contacts born in this month (1 to 12); 0: any.</summary>
    Public Property Mes_Aniversario As Integer
    ''' <summary>Put before each contact's name on its row (a greeting such as "Sr.").</summary>
    Public Property Prefixo_Nome_Contatos As String = ""
    ''' <summary>The e-mails go to the clipboard separated by semicolons, or (the other) by commas.</summary>
    Public Property Colar_Area_Transf As Boolean
    Public Property Colar_Area_Transf_Virgula As Boolean
#End Region

#Region "Tipos de produtos"
    ''' <summary>The kinds a product filter may name.</summary>
    Public ReadOnly Property Tipos As Tipos_Produtos_Tipos()
        Get
            Return [Enum].GetValues(GetType(Tipos_Produtos_Tipos)).Cast(Of Tipos_Produtos_Tipos)().Where(Function(T) T <> Tipos_Produtos_Tipos.Nenhum).ToArray()
        End Get
    End Property

    Public Property Tipo As Tipos_Produtos_Tipos
        Get
            Return _Tipo
        End Get
        Set(value As Tipos_Produtos_Tipos)
            If SetProperty(_Tipo, value) Then
                Tipo_Filtro = New Valores
                Envia_Propriedade_Alterada("Tem_Tipo")
            End If
        End Set
    End Property

    Public ReadOnly Property Tem_Tipo As Boolean
        Get
            Return _Tipo <> Tipos_Produtos_Tipos.Nenhum
        End Get
    End Property

    ''' <summary>The grouping typed or chosen, to be added to Lista_Tipos_Filtros.</summary>
    Public Property Tipo_Filtro As Valores
        Get
            Return _Tipo_Filtro
        End Get
        Set(value As Valores)
            SetProperty(_Tipo_Filtro, value)
        End Set
    End Property

    ''' <summary>Reads the grouping of the current kind whose code is Codigo into Tipo_Filtro (an empty one when none has it).</summary>
    Public Sub Carregar_Tipo_Filtro(Codigo As Integer)
        Dim Texto As String = Codigo.ToString()
        Dim Achado As Valores = Nothing
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Select Case _Tipo
                Case Tipos_Produtos_Tipos.Classes
                    Achado = Contexto.Set(Of Classes)().Where(Function(E) E.Codigo = Texto).Select(Function(E) New Valores With {.Ordem = E.Ordem, .Nome = E.Nome}).FirstOrDefault()
                Case Tipos_Produtos_Tipos.Familias
                    Achado = Contexto.Set(Of Familias)().Where(Function(E) E.Codigo = Texto).Select(Function(E) New Valores With {.Ordem = E.Ordem, .Nome = E.Nome}).FirstOrDefault()
                Case Tipos_Produtos_Tipos.Grupos
                    Achado = Contexto.Set(Of Grupos)().Where(Function(E) E.Codigo = Texto).Select(Function(E) New Valores With {.Ordem = E.Ordem, .Nome = E.Nome}).FirstOrDefault()
                Case Tipos_Produtos_Tipos.Subclasses
                    Achado = Contexto.Set(Of Subclasses)().Where(Function(E) E.Codigo = Texto).Select(Function(E) New Valores With {.Ordem = E.Ordem, .Nome = E.Nome}).FirstOrDefault()
                Case Tipos_Produtos_Tipos.Pesquisa_1
                    Achado = Contexto.Set(Of Pesquisa1)().Where(Function(E) E.Codigo = Texto).Select(Function(E) New Valores With {.Ordem = E.Ordem, .Nome = E.Nome}).FirstOrDefault()
                Case Tipos_Produtos_Tipos.Pesquisa_2
                    Achado = Contexto.Set(Of Pesquisa2)().Where(Function(E) E.Codigo = Texto).Select(Function(E) New Valores With {.Ordem = E.Ordem, .Nome = E.Nome}).FirstOrDefault()
                Case Tipos_Produtos_Tipos.Pesquisa_3
                    Achado = Contexto.Set(Of Pesquisa3)().Where(Function(E) E.Codigo = Texto).Select(Function(E) New Valores With {.Ordem = E.Ordem, .Nome = E.Nome}).FirstOrDefault()
            End Select
        End Using
        If Achado Is Nothing Then
            Tipo_Filtro = New Valores
        Else
            Achado.Codigo = Codigo
            Achado.Tipo = CInt(_Tipo)
            Tipo_Filtro = Achado
        End If
    End Sub

    ''' <summary>Adds Tipo_Filtro to the list of groupings: it must have been found and not be listed yet.</summary>
    Public Sub Adicionar_Filtro_Tipo_Lista()
        If _Tipo_Filtro Is Nothing OrElse _Tipo_Filtro.Ordem = 0 Then Throw New Campo_Obrigatorio_Branco("Código")
        Dim Novo = _Tipo_Filtro
        If Controlador_Selecao.Lista_Tipos_Filtros.Any(Function(V) V.Tipo = Novo.Tipo AndAlso V.Ordem = Novo.Ordem) Then
            Throw New Campo_Incorreto("Filtro", "O filtro '" & Novo.Codigo_Nome & "' já está na lista.")
        End If
        Controlador_Selecao.Lista_Tipos_Filtros.Add(Novo)
        Tipo_Filtro = New Valores
    End Sub

    Public Sub Remover_Item_Lista_Produtos(Itens As IEnumerable(Of Prod_Serv_Busca))
        For Each Item In Itens.ToList()
            Controlador_Selecao.Lista_Produtos.Remove(Item)
        Next
    End Sub
#End Region

#Region "Resultado"
    ''' <summary>Rows written to the mailing list by the last selection (raised as they are written).</summary>
    Public Property Qtd_Registros As Integer
        Get
            Return _Qtd_Registros
        End Get
        Private Set(value As Integer)
            SetProperty(_Qtd_Registros, value)
        End Set
    End Property

    ''' <summary>The distinct e-mails of the rows written, separated by "; " (by ", " with Colar_Area_Transf_Virgula).</summary>
    Public Property Emails As String
        Get
            Return _Emails
        End Get
        Private Set(value As String)
            SetProperty(_Emails, value)
        End Set
    End Property
#End Region

#Region "Seleção"
    ''' <summary>Checks the dates each chosen filter needs.</summary>
    Public Sub Validar()
        If Possui_Contas_Receber Then
            If Not Vencimento_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Vencimento Inicial")
            If Not Vencimento_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Vencimento Final")
            If Vencimento_Final.Value < Vencimento_Inicial.Value Then Throw New Campo_Obrigatorio_Branco("Data Vencimento Inicial", "A data de vencimento inicial deve ser anterior à final.")
        End If
        Select Case Compras
            Case Compras_Selecao.Sem_Compras
                If Not Data_Sem_Compras.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial Sem Compras")
            Case Compras_Selecao.Com_Compras
                If Not Data_Com_Compras_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial Com Compras")
                If Not Data_Com_Compras_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final Com Compras")
                If Data_Com_Compras_Final.Value < Data_Com_Compras_Inicial.Value Then Throw New Campo_Obrigatorio_Branco("Data Inicial Com Compras", "A data inicial das compras deve ser anterior à final.")
        End Select
    End Sub

    ''' <summary>
    ''' Selects the customers and suppliers that pass the filters, writes their rows to the mailing list and gathers
    ''' their e-mails (on another thread).
    ''' </summary>
    Public Function Pesquisar() As Task
        Validar()
        Qtd_Registros = 0
        Emails = ""
        Return Task.Run(Sub() Selecionar_Gravar())
    End Function

    ''' <summary>The rows of the customers and suppliers that pass the filters, as they are written to the mailing list.</summary>
    Public Function Montar_Linhas(Contexto As S9DbContext) As List(Of View_Mala_Direta_Manutencao)
        Dim Clientes = Filtrar_Clientes(Contexto).ToList()
        Dim Ordens = Clientes.Select(Function(C) C.Ordem).ToList()
        Dim Contatos_Clientes = Contexto.Set(Of Cli_For_Contatos)().AsNoTracking().Where(Function(C) Ordens.Contains(C.Ordem_Cli_For)).ToList().
            GroupBy(Function(C) C.Ordem_Cli_For).ToDictionary(Function(G) G.Key, Function(G) G.OrderBy(Function(C) C.Ordem).ToList())
        Dim Linhas As New List(Of View_Mala_Direta_Manutencao)
        For Each Cliente In Clientes
            Dim Do_Cliente As List(Of Cli_For_Contatos) = Nothing
            If Not Contatos_Clientes.TryGetValue(Cliente.Ordem, Do_Cliente) Then Do_Cliente = New List(Of Cli_For_Contatos)
            Linhas.AddRange(Linhas_Cliente(Cliente, Do_Cliente))
        Next
        Return Linhas
    End Function

    ''' <summary>The rows of one customer: itself with its preferred e-mail, its first contact or all its contacts.</summary>
    Public Function Linhas_Cliente(Cliente As Cli_For, Contatos_Cliente As IList(Of Cli_For_Contatos)) As List(Of View_Mala_Direta_Manutencao)
        Dim Validos = Contatos_Cliente.Where(Function(C) Mes_Aniversario = 0 OrElse C.Mes_Aniv = Mes_Aniversario).ToList()
        Dim Linhas As New List(Of View_Mala_Direta_Manutencao)
        Select Case Contatos
            Case Contatos_Selecao.Sem_Contato
                Dim Preferido = Validos.FirstOrDefault(Function(C) Tem_Email(C) AndAlso (Tipo_Contato_Preferencial = "" OrElse String.Equals(C.Tipo_Email, Tipo_Contato_Preferencial, StringComparison.OrdinalIgnoreCase)))
                If Preferido Is Nothing AndAlso Tipo_Contato_Preferencial = "" Then Preferido = Validos.FirstOrDefault()
                If Preferido Is Nothing AndAlso Mes_Aniversario <> 0 Then Return Linhas
                Linhas.Add(Linha(Cliente, Cliente.Nome, If(Preferido Is Nothing, "", Preferido.Email), Cliente.Fone_1))
            Case Contatos_Selecao.Primeiro_Contato
                Dim Primeiro = Validos.FirstOrDefault(Function(C) Not Apenas_Contatos_Com_Email OrElse Tem_Email(C))
                If Primeiro IsNot Nothing Then Linhas.Add(Linha(Cliente, Prefixo(Primeiro.Nome), Primeiro.Email, If(String.IsNullOrWhiteSpace(Primeiro.Telefone), Cliente.Fone_1, Primeiro.Telefone)))
            Case Contatos_Selecao.Todos_Contatos
                For Each Contato In Validos
                    Linhas.Add(Linha(Cliente, Prefixo(Contato.Nome), Contato.Email, If(String.IsNullOrWhiteSpace(Contato.Telefone), Cliente.Fone_1, Contato.Telefone)))
                Next
        End Select
        If Apenas_Contatos_Com_Email Then Linhas.RemoveAll(Function(L) String.IsNullOrWhiteSpace(L.Email))
        Return Linhas
    End Function

    ''' <summary>The e-mails of the rows, each once, separated as the clipboard option says.</summary>
    Public Function Juntar_Emails(Linhas As IEnumerable(Of View_Mala_Direta_Manutencao)) As String
        Dim Separador As String = If(Colar_Area_Transf_Virgula, ", ", "; ")
        Return String.Join(Separador, Linhas.Select(Function(L) If(L.Email, "").Trim()).Where(Function(E) E <> "").Distinct(StringComparer.OrdinalIgnoreCase))
    End Function

    Private Shared Function Tem_Email(Contato As Cli_For_Contatos) As Boolean
        Return Not String.IsNullOrWhiteSpace(Contato.Email)
    End Function

    Private Function Prefixo(Nome As String) As String
        Return (If(Prefixo_Nome_Contatos, "").Trim() & " " & If(Nome, "").Trim()).Trim()
    End Function

    Private Shared Function Linha(Cliente As Cli_For, Nome As String, Email As String, Telefone As String) As View_Mala_Direta_Manutencao
        Dim Endereco As String = If(Cliente.Endereco, "").Trim()
        If Not String.IsNullOrWhiteSpace(Cliente.Numero) Then Endereco &= ", " & Cliente.Numero.Trim()
        Return New View_Mala_Direta_Manutencao With {.Nome = Nome, .Email = If(Email, "").Trim(), .Telefone = If(Telefone, ""), .Endereco = Endereco,
            .Bairro = Cliente.Bairro, .Cidade = Cliente.Cidade, .UF = Cliente.Estado, .CEP = Cliente.CEP, .Ordem_Cli_For = Cliente.Ordem}
    End Function

    ''' <summary>The customers and suppliers that pass the filters (those marked for no mailing never do).</summary>
    Private Function Filtrar_Clientes(Contexto As S9DbContext) As IQueryable(Of Cli_For)
        Dim Clientes = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(C) Not C.Sem_Mala_Direta)
        Dim Filial = CInt(If(Detalhe_Filial.Valor_Salvar, 0))
        If Filial <> 0 Then Clientes = Clientes.Where(Function(C) C.Ordem_Filial = Filial)
        Dim Classe = CInt(If(Detalhe_Classe_Cli_For.Valor_Salvar, 0))
        If Classe <> 0 Then Clientes = Clientes.Where(Function(C) C.Ordem_Classe = Classe)
        Dim Vendedor = CInt(If(Detalhe_Vendedor.Valor_Salvar, 0))
        If Vendedor <> 0 Then Clientes = Clientes.Where(Function(C) C.Ordem_Vendedor = Vendedor)
        Dim Grupo = CInt(If(Detalhe_Grupo_Interesse.Valor_Salvar, 0))
        If Grupo <> 0 Then
            Dim No_Grupo = Contexto.Set(Of View_Cli_For_Grupos_Mala)().Where(Function(G) G.Ordem_Grupo_Mala = Grupo).Select(Function(G) G.Ordem_Cli_For)
            Clientes = Clientes.Where(Function(C) No_Grupo.Contains(C.Ordem))
        End If
        Dim Cidade = Controlador_Selecao.Cidade.Trim()
        If Cidade <> "" Then Clientes = Clientes.Where(Function(C) C.Cidade = Cidade)
        Dim Estado = Controlador_Selecao.Estado.Trim()
        If Estado <> "" Then Clientes = Clientes.Where(Function(C) C.Estado = Estado)
        Dim Pessoa = If(Fisica_Juridica, "").Trim()
        If Pessoa <> "" Then Clientes = Clientes.Where(Function(C) C.Fisica_Juridica = Pessoa)

        If Possui_Contas_Receber Then
            Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
            Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
            Dim Inicio = Vencimento_Inicial.Value.Date
            Dim Fim = Vencimento_Final.Value.Date.AddDays(1)
            Dim Devedores = Contexto.Set(Of Financeiro_Contas)().Where(Function(F) F.Pagar_Receber = Receber AndAlso F.Situacao = Aberto AndAlso
                                                                           F.Data_Vencimento >= Inicio AndAlso F.Data_Vencimento < Fim).Select(Function(F) F.Ordem_Cli_For)
            Clientes = Clientes.Where(Function(C) Devedores.Contains(C.Ordem))
        End If

        Dim Saida = CStr(Ex_Enumeradores.Ler_Codigo(Tipos_Operacao.Saida))
        Dim Vendas = Sem_Orcamentos(Contexto.Set(Of Movimento)()).Where(Function(M) M.Entrada_Saida = Saida AndAlso Not M.Apagado)
        Select Case Compras
            Case Compras_Selecao.Sem_Compras
                Dim Desde = Data_Sem_Compras.Value.Date
                Dim Compraram = Vendas.Where(Function(M) M.Data >= Desde).Select(Function(M) M.Ordem_Cli_For)
                Clientes = Clientes.Where(Function(C) Not Compraram.Contains(C.Ordem))
            Case Compras_Selecao.Com_Compras
                Dim Inicio = Data_Com_Compras_Inicial.Value.Date
                Dim Fim = Data_Com_Compras_Final.Value.Date.AddDays(1)
                Dim Compraram = Vendas.Where(Function(M) M.Data >= Inicio AndAlso M.Data < Fim).Select(Function(M) M.Ordem_Cli_For)
                Clientes = Clientes.Where(Function(C) Compraram.Contains(C.Ordem))
        End Select

        Dim Produtos = Controlador_Selecao.Lista_Produtos.Select(Function(P) P.Ordem).ToList()
        Dim Filtros = Controlador_Selecao.Lista_Tipos_Filtros.ToList()
        If Produtos.Count > 0 OrElse Filtros.Count > 0 Then
            Dim De = Function(Tipo As Tipos_Produtos_Tipos) Filtros.Where(Function(F) F.Tipo = CInt(Tipo)).Select(Function(F) F.Ordem).ToList()
            Dim Classes = De(Tipos_Produtos_Tipos.Classes), Familias = De(Tipos_Produtos_Tipos.Familias), Grupos = De(Tipos_Produtos_Tipos.Grupos)
            Dim Subclasses = De(Tipos_Produtos_Tipos.Subclasses), Pesquisas1 = De(Tipos_Produtos_Tipos.Pesquisa_1)
            Dim Pesquisas2 = De(Tipos_Produtos_Tipos.Pesquisa_2), Pesquisas3 = De(Tipos_Produtos_Tipos.Pesquisa_3)
            Dim Escolhidos = Contexto.Set(Of Prod_Serv)().Where(Function(P) Produtos.Contains(P.Ordem) OrElse Classes.Contains(P.Ordem_Classe) OrElse
                                                                      Familias.Contains(P.Ordem_Familia) OrElse Grupos.Contains(P.Ordem_Grupo) OrElse
                                                                      Subclasses.Contains(P.Ordem_Subclasse) OrElse Pesquisas1.Contains(P.Ordem_Pesquisa1) OrElse
                                                                      Pesquisas2.Contains(P.Ordem_Pesquisa2) OrElse Pesquisas3.Contains(P.Ordem_Pesquisa3)).Select(Function(P) P.Ordem)
            Dim Compraram = From M In Vendas
                            Join I In Contexto.Set(Of View_Movimento_Prod_Serv)() On I.Ordem_Movimento Equals M.Ordem
                            Where Not I.Linha_Excluida AndAlso Escolhidos.Contains(I.Ordem_Prod_Serv)
                            Select M.Ordem_Cli_For
            Clientes = Clientes.Where(Function(C) Compraram.Contains(C.Ordem))
        End If
        Return Clientes.OrderBy(Function(C) C.Nome)
    End Function

    Private Sub Selecionar_Gravar()
        Dim Linhas As List(Of View_Mala_Direta_Manutencao)
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Linhas = Montar_Linhas(Contexto)
        End Using
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID, False)
            For Each Bloco In Linhas.Select(Function(L, I) New With {L, .Bloco = I \ 100}).GroupBy(Function(X) X.Bloco)
                Contexto.Set(Of View_Mala_Direta_Manutencao)().AddRange(Bloco.Select(Function(X) X.L))
                Contexto.SaveChanges()
                Qtd_Registros += Bloco.Count()
            Next
        End Using
        Emails = Juntar_Emails(Linhas)
    End Sub
#End Region

End Class

Imports System.Collections.Specialized
Imports System.Data.Entity
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The operations of one tax class (View_Classe_Imposto_Operacao rows of Ordem_Classe_Imposto): for an operation and a
''' set of states (Estados, "SP;RJ"), the CFOP of products and services (note and coupon) and the ICMS, IPI, PIS/COFINS,
''' ISS and fiscal printer rules. The configuration screen edits Linha step by step and validates it by part.
''' </summary>
Public Class Classe_Classe_Imposto_Operacao
    Inherits S9Classe_Dados(Of View_Classe_Imposto_Operacao)

    ''' <summary>The parts of an operation the configuration screen validates, one per step or tab.</summary>
    Public Enum Parte_Validacao
        Geral
        Imposto_ICMS
        Imposto_IPI
        Imposto_ISS
        Imposto_PIS_COFINS
        Imposto_PIS_COFINS_Servico
        Outro_Imposto_Impressora_Fiscal
        Outro_Imposto_ISS
        Tudo
    End Enum

    ''' <summary>Every state and "EX" (abroad), in the order the screen shows them.</summary>
    Public Shared ReadOnly Estados_Validos As String() = {"AC", "AL", "AM", "AP", "BA", "CE", "DF", "ES", "GO", "MA", "MG", "MS", "MT", "PA", "PB", "PE", "PI", "PR", "RJ", "RN", "RO", "RR", "RS", "SC", "SE", "SP", "TO", "EX"}

    Private _Tipo_Operacao As Tipos_Operacao = Tipos_Operacao.Saida
    Private _Detalhe_Operacao As Detalhes_Sub_Tabela(Of Operacoes)
    Private _Detalhe_CFOP_Prod As Detalhes_Sub_Tabela(Of CFOP)
    Private _Detalhe_CFOP_Prod_Cupom As Detalhes_Sub_Tabela(Of CFOP)
    Private _Detalhe_CFOP_Serv As Detalhes_Sub_Tabela(Of CFOP)
    Private _Detalhe_CFOP_Serv_Cupom As Detalhes_Sub_Tabela(Of CFOP)
    Private _Controlador_Simulador As Simulador
    Private _Carregando_Detalhes As Boolean

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The tax class whose operations are listed and started.</summary>
    Public Property Ordem_Classe_Imposto As Integer

    Public Property Tipo_Operacao As Tipos_Operacao
        Get
            Return _Tipo_Operacao
        End Get
        Set(value As Tipos_Operacao)
            _Tipo_Operacao = value
            Envia_Propriedade_Alterada("Tipo_Operacao")
        End Set
    End Property

    ''' <summary>The errors of the last Copia_Operacoes_Outra_Classe_Imposto, one per operation not copied.</summary>
    Public Property Copiar_Classe_Impostos_Erros_Copiar_Po As List(Of Exception)

    Public Overrides Property Linha As View_Classe_Imposto_Operacao
        Get
            Return MyBase.Linha
        End Get
        Set(value As View_Classe_Imposto_Operacao)
            MyBase.Linha = value
            Carregar_Detalhes()
            For Each UF In Estados_Validos
                Envia_Propriedade_Alterada("UF_" & UF)
            Next
        End Set
    End Property

#Region "Listas das situações"
    ''' <summary>The choices of a list of tax situations on the tax pages (its items, Fornecedor_de_Dados).</summary>
    Public Class Fonte_Combo(Of T)
        Public Sub New(Itens As IEnumerable(Of T))
            Fornecedor_de_Dados = Itens.ToList()
        End Sub

        Public ReadOnly Property Fornecedor_de_Dados As List(Of T)
    End Class

    ''' <summary>The ICMS page's CST list: the situations of the normal regime (Combos_Classe_Imposto_ICMS_CST's codes).</summary>
    Public ReadOnly Property Controlador_Combo_View_CST_ICMS As New Fonte_Combo(Of Fonte_Dados_ICMS)(
        Situacoes_ICMS(Classe_Fonte_Dados_Basica(Of Combos_Classe_Imposto_ICMS_CST).Instancia.Lista.Select(Function(C) C.Codigo)))

    ''' <summary>The ICMS page's CSOSN list: the situations of the Simples Nacional (Combos_Classe_Imposto_ICMS_CSOSN's codes).</summary>
    Public ReadOnly Property Controlador_Combo_View_Classe_Imposto_CSOSN As New Fonte_Combo(Of Fonte_Dados_ICMS)(
        Situacoes_ICMS(Classe_Fonte_Dados_Basica(Of Combos_Classe_Imposto_ICMS_CSOSN).Instancia.Lista.Select(Function(C) C.Codigo)))

    ''' <summary>The ICMS situations (Fonte_Dados_ICMS) whose code is among Codigos, in their order.</summary>
    Private Shared Function Situacoes_ICMS(Codigos As IEnumerable(Of String)) As IEnumerable(Of Fonte_Dados_ICMS)
        Dim Lista = Codigos.ToList()
        Return Classe_Fonte_Dados_Basica(Of Fonte_Dados_ICMS).Instancia.Lista.Where(Function(F) Lista.Contains(F.Codigo))
    End Function

    ''' <summary>A choice of the ICMS page's load list (Cod_Situacao_Carga_Media_ICMS, a Situacao_Carga_Media_ICMS) and its name.</summary>
    Public Class Situacao_Carga_Media
        Public Property Cod_Situacao_Carga_Media_ICMS As Integer
        Public Property Nom_Situacao_Carga_Media_ICMS As String
    End Class

    ''' <summary>The ICMS page's load list: the average and the net load.</summary>
    Public ReadOnly Property Carga_Media_VIEW_ICMS As New Fonte_Combo(Of Situacao_Carga_Media)(
        {New Situacao_Carga_Media With {.Cod_Situacao_Carga_Media_ICMS = Situacao_Carga_Media_ICMS.Carga_Media, .Nom_Situacao_Carga_Media_ICMS = "Carga Média"},
         New Situacao_Carga_Media With {.Cod_Situacao_Carga_Media_ICMS = Situacao_Carga_Media_ICMS.Carga_Liquida, .Nom_Situacao_Carga_Media_ICMS = "Carga Líquida"}})

    ''' <summary>The PIS/COFINS pages' CST list (of products and of services).</summary>
    Public ReadOnly Property Controlador_Combo_View_CST_PIS_COFINS As New Fonte_Combo(Of Fonte_Dados_PIS_COFINS)(Classe_Fonte_Dados_Basica(Of Fonte_Dados_PIS_COFINS).Instancia.Lista)
#End Region

#Region "Detalhes"
    ''' <summary>The operation of the row (Ordem_Operacao), among the operations of the direction.</summary>
    Public ReadOnly Property Detalhe_Operacao As Detalhes_Sub_Tabela(Of Operacoes)
        Get
            If _Detalhe_Operacao Is Nothing Then
                Dim Direcao As String = If(_Tipo_Operacao = Tipos_Operacao.Entrada, "E", "S")
                _Detalhe_Operacao = New Detalhes_Sub_Tabela(Of Operacoes)(Conexao, "Codigo", "Nome", "Ordem", 0, Function(O) O.Entrada_Saida = Direcao)
                AddHandler _Detalhe_Operacao.Valor_SalvarChanged, Sub()
                                                                      If _Carregando_Detalhes OrElse Linha Is Nothing Then Exit Sub
                                                                      Linha.Ordem_Operacao = CInt(Val(If(_Detalhe_Operacao.Valor_Salvar, 0)))
                                                                      Linha.Codigo_Operacao = If(_Detalhe_Operacao.Valor_Chave Is Nothing, "", _Detalhe_Operacao.Valor_Chave.ToString())
                                                                  End Sub
            End If
            Return _Detalhe_Operacao
        End Get
    End Property

    Public ReadOnly Property Detalhe_CFOP_Prod As Detalhes_Sub_Tabela(Of CFOP)
        Get
            If _Detalhe_CFOP_Prod Is Nothing Then _Detalhe_CFOP_Prod = Criar_Detalhe_CFOP(Sub(L, V) L.Ordem_CFOP_Prod_NF = V)
            Return _Detalhe_CFOP_Prod
        End Get
    End Property

    Public ReadOnly Property Detalhe_CFOP_Prod_Cupom As Detalhes_Sub_Tabela(Of CFOP)
        Get
            If _Detalhe_CFOP_Prod_Cupom Is Nothing Then _Detalhe_CFOP_Prod_Cupom = Criar_Detalhe_CFOP(Sub(L, V) L.Ordem_CFOP_Prod_CF = V)
            Return _Detalhe_CFOP_Prod_Cupom
        End Get
    End Property

    Public ReadOnly Property Detalhe_CFOP_Serv As Detalhes_Sub_Tabela(Of CFOP)
        Get
            If _Detalhe_CFOP_Serv Is Nothing Then _Detalhe_CFOP_Serv = Criar_Detalhe_CFOP(Sub(L, V) L.Ordem_CFOP_Serv_NF = V)
            Return _Detalhe_CFOP_Serv
        End Get
    End Property

    Public ReadOnly Property Detalhe_CFOP_Serv_Cupom As Detalhes_Sub_Tabela(Of CFOP)
        Get
            If _Detalhe_CFOP_Serv_Cupom Is Nothing Then _Detalhe_CFOP_Serv_Cupom = Criar_Detalhe_CFOP(Sub(L, V) L.Ordem_CFOP_Serv_CF = V)
            Return _Detalhe_CFOP_Serv_Cupom
        End Get
    End Property

    ''' <summary>A CFOP field whose chosen row's Ordem is written into the row by Gravar_Em.</summary>
    Private Function Criar_Detalhe_CFOP(Gravar_Em As Action(Of View_Classe_Imposto_Operacao, Integer)) As Detalhes_Sub_Tabela(Of CFOP)
        Dim Detalhe As New Detalhes_Sub_Tabela(Of CFOP)(Conexao, "Codigo", "Nome", "Ordem")
        AddHandler Detalhe.Valor_SalvarChanged, Sub()
                                                    If _Carregando_Detalhes OrElse Linha Is Nothing Then Exit Sub
                                                    Gravar_Em(Linha, CInt(Val(If(Detalhe.Valor_Salvar, 0))))
                                                End Sub
        Return Detalhe
    End Function

    ''' <summary>Shows in the operation and CFOP fields (once the screen asked for them) the rows the current row names.</summary>
    Private Sub Carregar_Detalhes()
        If Linha Is Nothing Then Exit Sub
        _Carregando_Detalhes = True
        Try
            If _Detalhe_Operacao IsNot Nothing Then _Detalhe_Operacao.Valor_Salvar = Linha.Ordem_Operacao
            If _Detalhe_CFOP_Prod IsNot Nothing Then _Detalhe_CFOP_Prod.Valor_Salvar = Linha.Ordem_CFOP_Prod_NF
            If _Detalhe_CFOP_Prod_Cupom IsNot Nothing Then _Detalhe_CFOP_Prod_Cupom.Valor_Salvar = Linha.Ordem_CFOP_Prod_CF
            If _Detalhe_CFOP_Serv IsNot Nothing Then _Detalhe_CFOP_Serv.Valor_Salvar = Linha.Ordem_CFOP_Serv_NF
            If _Detalhe_CFOP_Serv_Cupom IsNot Nothing Then _Detalhe_CFOP_Serv_Cupom.Valor_Salvar = Linha.Ordem_CFOP_Serv_CF
        Finally
            _Carregando_Detalhes = False
        End Try
    End Sub
#End Region

#Region "Estados"
    ''' <summary>Whether the current row covers the state.</summary>
    Public Function Tem_Estado(UF As String) As Boolean
        If Linha Is Nothing Then Return False
        Return Lista_Estados(Linha.Estados).Contains(UF)
    End Function

    ''' <summary>Adds the state to, or takes it from, the states of the current row (kept in the screen's order).</summary>
    Public Sub Marcar_Estado(UF As String, Marcado As Boolean)
        If Linha Is Nothing Then Exit Sub
        Dim Atuais = Lista_Estados(Linha.Estados)
        If Marcado Then Atuais.Add(UF) Else Atuais.Remove(UF)
        Linha.Estados = String.Join(";", Estados_Validos.Where(Function(E) Atuais.Contains(E)))
        Envia_Propriedade_Alterada("UF_" & UF)
    End Sub

    ''' <summary>The states of an Estados text ("SP;RJ").</summary>
    Public Shared Function Lista_Estados(Estados As String) As HashSet(Of String)
        Return New HashSet(Of String)(If(Estados, "").Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(E) E.Trim().ToUpperInvariant()))
    End Function

    Public Property UF_AC As Boolean
        Get
            Return Tem_Estado("AC")
        End Get
        Set(value As Boolean)
            Marcar_Estado("AC", value)
        End Set
    End Property

    Public Property UF_AL As Boolean
        Get
            Return Tem_Estado("AL")
        End Get
        Set(value As Boolean)
            Marcar_Estado("AL", value)
        End Set
    End Property

    Public Property UF_AM As Boolean
        Get
            Return Tem_Estado("AM")
        End Get
        Set(value As Boolean)
            Marcar_Estado("AM", value)
        End Set
    End Property

    Public Property UF_AP As Boolean
        Get
            Return Tem_Estado("AP")
        End Get
        Set(value As Boolean)
            Marcar_Estado("AP", value)
        End Set
    End Property

    Public Property UF_BA As Boolean
        Get
            Return Tem_Estado("BA")
        End Get
        Set(value As Boolean)
            Marcar_Estado("BA", value)
        End Set
    End Property

    Public Property UF_CE As Boolean
        Get
            Return Tem_Estado("CE")
        End Get
        Set(value As Boolean)
            Marcar_Estado("CE", value)
        End Set
    End Property

    Public Property UF_DF As Boolean
        Get
            Return Tem_Estado("DF")
        End Get
        Set(value As Boolean)
            Marcar_Estado("DF", value)
        End Set
    End Property

    Public Property UF_ES As Boolean
        Get
            Return Tem_Estado("ES")
        End Get
        Set(value As Boolean)
            Marcar_Estado("ES", value)
        End Set
    End Property

    Public Property UF_GO As Boolean
        Get
            Return Tem_Estado("GO")
        End Get
        Set(value As Boolean)
            Marcar_Estado("GO", value)
        End Set
    End Property

    Public Property UF_MA As Boolean
        Get
            Return Tem_Estado("MA")
        End Get
        Set(value As Boolean)
            Marcar_Estado("MA", value)
        End Set
    End Property

    Public Property UF_MG As Boolean
        Get
            Return Tem_Estado("MG")
        End Get
        Set(value As Boolean)
            Marcar_Estado("MG", value)
        End Set
    End Property

    Public Property UF_MS As Boolean
        Get
            Return Tem_Estado("MS")
        End Get
        Set(value As Boolean)
            Marcar_Estado("MS", value)
        End Set
    End Property

    Public Property UF_MT As Boolean
        Get
            Return Tem_Estado("MT")
        End Get
        Set(value As Boolean)
            Marcar_Estado("MT", value)
        End Set
    End Property

    Public Property UF_PA As Boolean
        Get
            Return Tem_Estado("PA")
        End Get
        Set(value As Boolean)
            Marcar_Estado("PA", value)
        End Set
    End Property

    Public Property UF_PB As Boolean
        Get
            Return Tem_Estado("PB")
        End Get
        Set(value As Boolean)
            Marcar_Estado("PB", value)
        End Set
    End Property

    Public Property UF_PE As Boolean
        Get
            Return Tem_Estado("PE")
        End Get
        Set(value As Boolean)
            Marcar_Estado("PE", value)
        End Set
    End Property

    Public Property UF_PI As Boolean
        Get
            Return Tem_Estado("PI")
        End Get
        Set(value As Boolean)
            Marcar_Estado("PI", value)
        End Set
    End Property

    Public Property UF_PR As Boolean
        Get
            Return Tem_Estado("PR")
        End Get
        Set(value As Boolean)
            Marcar_Estado("PR", value)
        End Set
    End Property

    Public Property UF_RJ As Boolean
        Get
            Return Tem_Estado("RJ")
        End Get
        Set(value As Boolean)
            Marcar_Estado("RJ", value)
        End Set
    End Property

    Public Property UF_RN As Boolean
        Get
            Return Tem_Estado("RN")
        End Get
        Set(value As Boolean)
            Marcar_Estado("RN", value)
        End Set
    End Property

    Public Property UF_RO As Boolean
        Get
            Return Tem_Estado("RO")
        End Get
        Set(value As Boolean)
            Marcar_Estado("RO", value)
        End Set
    End Property

    Public Property UF_RR As Boolean
        Get
            Return Tem_Estado("RR")
        End Get
        Set(value As Boolean)
            Marcar_Estado("RR", value)
        End Set
    End Property

    Public Property UF_RS As Boolean
        Get
            Return Tem_Estado("RS")
        End Get
        Set(value As Boolean)
            Marcar_Estado("RS", value)
        End Set
    End Property

    Public Property UF_SC As Boolean
        Get
            Return Tem_Estado("SC")
        End Get
        Set(value As Boolean)
            Marcar_Estado("SC", value)
        End Set
    End Property

    Public Property UF_SE As Boolean
        Get
            Return Tem_Estado("SE")
        End Get
        Set(value As Boolean)
            Marcar_Estado("SE", value)
        End Set
    End Property

    Public Property UF_SP As Boolean
        Get
            Return Tem_Estado("SP")
        End Get
        Set(value As Boolean)
            Marcar_Estado("SP", value)
        End Set
    End Property

    Public Property UF_TO As Boolean
        Get
            Return Tem_Estado("TO")
        End Get
        Set(value As Boolean)
            Marcar_Estado("TO", value)
        End Set
    End Property

    Public Property UF_EX As Boolean
        Get
            Return Tem_Estado("EX")
        End Get
        Set(value As Boolean)
            Marcar_Estado("EX", value)
        End Set
    End Property
#End Region

#Region "Linha e lista"
    ''' <summary>Starts an operation of the tax class Ordem_Classe.</summary>
    Public Overloads Sub Nova_Linha(Ordem_Classe As Integer)
        Ordem_Classe_Imposto = Ordem_Classe
        MyBase.Nova_Linha()
        Linha.Ordem_Classe_Imposto = Ordem_Classe
        Linha.Tipo_Operacao = If(_Tipo_Operacao = Tipos_Operacao.Entrada, "E", "S")
        Linha.Estados = ""
        Linha = Linha
    End Sub

    ''' <summary>An empty list of operations, for a class not written yet.</summary>
    Public Sub Iniciar_Classe(Ordem_Classe As Integer)
        Ordem_Classe_Imposto = Ordem_Classe
        Inicia_Lista_Nao_Editavel(Of View_Classe_Imposto_Operacao)()
    End Sub

    ''' <summary>
    ''' Lists the operations of the tax class Ordem_Classe. Somente_Leitura reads them only to show; otherwise an
    ''' operation removed from Lista is deleted by Gravar_Lista_Sync.
    ''' </summary>
    Public Overloads Sub Pesquisar(Ordem_Classe As Integer, Somente_Leitura As Boolean)
        Ordem_Classe_Imposto = Ordem_Classe
        Dim Consulta = Contexto_Lista.Set(Of View_Classe_Imposto_Operacao)().Where(Function(O) O.Ordem_Classe_Imposto = Ordem_Classe).OrderBy(Function(O) O.Codigo_Operacao)
        Executa_Pesquisa(Consulta, 1, False, Somente_Leitura)
        If Not Somente_Leitura AndAlso Lista IsNot Nothing Then AddHandler DirectCast(Lista, INotifyCollectionChanged).CollectionChanged, AddressOf Lista_Alterada
    End Sub

    ''' <summary>Searches as every register does; each operation listed shows the name of its operation.</summary>
    Public Overrides Sub Executa_Pesquisa(Optional Consulta As IQueryable = Nothing, Optional Pagina As Integer = 0, Optional Atualizar As Boolean = False,
                                          Optional Sem_Rastreamento As Boolean = False, Optional Acrescentar As Boolean = False,
                                          Optional Selecionar_Primeira As Boolean = False, Optional Sem_Evento As Boolean = False)
        MyBase.Executa_Pesquisa(Consulta, Pagina, Atualizar, Sem_Rastreamento, Acrescentar, Selecionar_Primeira, Sem_Evento)
        If Lista Is Nothing Then Exit Sub
        Dim Linhas = Lista.OfType(Of View_Classe_Imposto_Operacao)().ToList()
        Dim Ordens = Linhas.Select(Function(O) O.Ordem_Operacao).Distinct().ToList()
        Dim Nomes = Contexto_Lista.Set(Of Operacoes)().AsNoTracking().Where(Function(O) Ordens.Contains(O.Ordem)).ToDictionary(Function(O) O.Ordem, Function(O) O.Nome)
        For Each Operacao In Linhas.Where(Function(O) Nomes.ContainsKey(O.Ordem_Operacao))
            Operacao.Nome = Nomes(Operacao.Ordem_Operacao)
        Next
    End Sub

    Private Sub Lista_Alterada(sender As Object, e As NotifyCollectionChangedEventArgs)
        If e.OldItems Is Nothing OrElse sender IsNot Lista Then Exit Sub
        For Each Item In e.OldItems
            Dim Entrada = Contexto_Lista.Entry(Item)
            If Entrada.State <> EntityState.Detached Then Entrada.State = EntityState.Deleted
        Next
    End Sub

    ''' <summary>Validates the whole row and writes it.</summary>
    Public Overrides Sub Gravar_Linha()
        Valida_Linha(Parte_Validacao.Tudo)
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>An exempt normal ICMS base: the row keeps the exempt modality and no base rate.</summary>
    Public Sub Atribui_Isento_Modalidade_Base_Calculo_Normal()
        If Linha Is Nothing Then Exit Sub
        Linha.ICMS_Norm_Modalidade_BC = Modalidade_ICMS_Normal.Isento
        Linha.ICMS_Norm_Percentual_MVA = 0
        Linha.ICMS_Norm_Percentual_Base_Reduzida = 0
    End Sub

    ''' <summary>An exempt substitution ICMS base: the row keeps the exempt modality and no MVA.</summary>
    Public Sub Atribui_Isento_Modalidade_Base_Calculo_Substituicao()
        If Linha Is Nothing Then Exit Sub
        Linha.ICMS_Subst_Modalidade_BC = Modalidade_ICMS_Subst.Isento
        Linha.ICMS_Subst_Percentual_MVA = 0
    End Sub

    ''' <summary>
    ''' Copies the operations of the tax class Classe_Origem into the current class (Ordem_Classe_Imposto). An operation
    ''' whose states the class already has for that operation is not copied: its error goes to
    ''' Copiar_Classe_Impostos_Erros_Copiar_Po. The list is read again afterwards.
    ''' </summary>
    Public Sub Copia_Operacoes_Outra_Classe_Imposto(Classe_Origem As Classe_Imposto)
        Dim Erros As New List(Of Exception)
        Dim Destino As Integer = Ordem_Classe_Imposto
        Dim Ordem_Origem As Integer = Classe_Origem.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Existentes = Contexto.Set(Of View_Classe_Imposto_Operacao)().Where(Function(O) O.Ordem_Classe_Imposto = Destino).ToList()
            For Each Origem In Contexto.Set(Of View_Classe_Imposto_Operacao)().AsNoTracking().Where(Function(O) O.Ordem_Classe_Imposto = Ordem_Origem).ToList()
                Dim Conflito = Estados_Repetidos(Origem, Existentes)
                If Conflito IsNot Nothing Then
                    Erros.Add(New Valor_Ja_Usado_No_Registro(Conflito, Origem.Estados, "A operação '" & Origem.Codigo_Operacao & "' já está configurada para o(s) estado(s) '" & Origem.Estados & "'."))
                    Continue For
                End If
                Dim Copia As New View_Classe_Imposto_Operacao
                JaltaRio_Funcoes.Objetos.Transfere_Dados(Origem, Copia, {"Ordem"}, Nothing, False)
                Copia.Ordem_Classe_Imposto = Destino
                Contexto.Set(Of View_Classe_Imposto_Operacao)().Add(Copia)
                Existentes.Add(Copia)
            Next
            Contexto.SaveChanges()
        End Using
        Copiar_Classe_Impostos_Erros_Copiar_Po = Erros
        Pesquisar(Destino, False)
    End Sub

    ''' <summary>The row among Outras (other than Linha) with the same operation and a state in common, or Nothing.</summary>
    Public Shared Function Estados_Repetidos(Linha As View_Classe_Imposto_Operacao, Outras As IEnumerable(Of View_Classe_Imposto_Operacao)) As View_Classe_Imposto_Operacao
        Dim Estados = Lista_Estados(Linha.Estados)
        Return Outras.FirstOrDefault(Function(O) O IsNot Linha AndAlso (Linha.Ordem = 0 OrElse O.Ordem <> Linha.Ordem) AndAlso
                                         O.Ordem_Operacao = Linha.Ordem_Operacao AndAlso Lista_Estados(O.Estados).Overlaps(Estados))
    End Function
#End Region

#Region "Validação"
    ''' <summary>
    ''' Checks the part of the current row: Campo_Obrigatorio_Branco / Campo_Incorreto name the field as the screen
    ''' knows it; Valor_Ja_Usado_No_Registro carries the operation of the class that already has one of the states.
    ''' The taxes of products are checked only when the row has a product CFOP, those of services only with a
    ''' service CFOP.
    ''' </summary>
    Public Sub Valida_Linha(Parte As Parte_Validacao)
        If Linha Is Nothing Then Throw New InvalidOperationException("Não há operação para validar.")
        Dim L = Linha
        Dim Tudo As Boolean = Parte = Parte_Validacao.Tudo
        Dim Tem_Produto As Boolean = L.Ordem_CFOP_Prod_NF <> 0 OrElse L.Ordem_CFOP_Prod_CF <> 0
        Dim Tem_Servico As Boolean = L.Ordem_CFOP_Serv_NF <> 0 OrElse L.Ordem_CFOP_Serv_CF <> 0

        If Tudo OrElse Parte = Parte_Validacao.Geral Then
            If L.Ordem_Operacao = 0 Then Throw New Campo_Obrigatorio_Branco("Operação", "Informe a operação.")
            Verificar_CFOP(_Detalhe_CFOP_Prod, "CFOP Produto")
            Verificar_CFOP(_Detalhe_CFOP_Prod_Cupom, "CFOP Produto Cupom")
            Verificar_CFOP(_Detalhe_CFOP_Serv, "CFOP Serviço")
            Verificar_CFOP(_Detalhe_CFOP_Serv_Cupom, "CFOP Serviço Cupom")
            If Not Tem_Produto AndAlso Not Tem_Servico Then Throw New Campo_Obrigatorio_Branco("Nome CFOP", "Informe ao menos um CFOP de produtos ou de serviços.")
            If Lista_Estados(L.Estados).Count = 0 Then Throw New Campo_Obrigatorio_Branco("Estados", "Selecione ao menos um estado.")
            If Lista IsNot Nothing Then
                Dim Conflito = Estados_Repetidos(L, Lista.OfType(Of View_Classe_Imposto_Operacao)())
                If Conflito IsNot Nothing Then
                    Throw New Valor_Ja_Usado_No_Registro(Conflito, L.Estados, "A operação '" & Conflito.Codigo_Operacao & "' já está configurada nesta classe para um dos estados selecionados.")
                End If
            End If
        End If

        If Tem_Produto AndAlso (Tudo OrElse Parte = Parte_Validacao.Imposto_ICMS) Then
            If String.IsNullOrWhiteSpace(L.ICMS_CST_CSOSN) Then Throw New Campo_Obrigatorio_Branco("CST|CSOSN", "Campo CST|CSOSN obrigatório.")
            If L.ICMS_Norm_Modalidade_BC = Modalidade_ICMS_Normal.MVA AndAlso L.ICMS_Norm_Percentual_MVA <= 0 Then
                Throw New Campo_Obrigatorio_Branco("Percentual de MVA Normal", "Informe o percentual de MVA do ICMS normal.")
            End If
            If L.ICMS_Calcula_Subst AndAlso L.ICMS_Subst_Modalidade_BC = Modalidade_ICMS_Subst.MVA AndAlso L.ICMS_Subst_Percentual_MVA <= 0 Then
                Throw New Campo_Obrigatorio_Branco("Percentual de MVA Subst.", "Informe o percentual de MVA do ICMS de substituição.")
            End If
            If L.ICMS_Norm_Percentual_Desoneracao > 0 AndAlso String.IsNullOrWhiteSpace(L.ICMS_Norm_Motivo_Desoneracao) Then
                Throw New Campo_Obrigatorio_Branco("Motivo Desoneração", "Informe o motivo da desoneração do ICMS.")
            End If
            If Not String.IsNullOrWhiteSpace(L.ICMS_Norm_Motivo_Desoneracao) AndAlso L.ICMS_Norm_Percentual_Desoneracao <= 0 Then
                Throw New Campo_Obrigatorio_Branco("Percentual de Desoneração", "Informe o percentual da desoneração do ICMS.")
            End If
            If L.ICMS_Norm_Percentual_Base_Reduzida < 0 OrElse L.ICMS_Norm_Percentual_Base_Reduzida >= 100 Then
                Throw New Campo_Obrigatorio_Branco("Base de Cálculo Reduzida", "O percentual de redução da base de cálculo deve ficar entre 0 e 100.")
            End If
        End If

        If Tem_Produto AndAlso (Tudo OrElse Parte = Parte_Validacao.Imposto_PIS_COFINS) Then
            If String.IsNullOrWhiteSpace(L.PIS_COFINS_CST) Then Throw New Campo_Obrigatorio_Branco("PIS COFINS CST", "Informe o CST de PIS/COFINS dos produtos.")
        End If

        If Tem_Servico AndAlso (Tudo OrElse Parte = Parte_Validacao.Imposto_PIS_COFINS_Servico) Then
            If String.IsNullOrWhiteSpace(L.PIS_COFINS_CST_Servico) Then Throw New Campo_Obrigatorio_Branco("PIS COFINS CST Servico", "Informe o CST de PIS/COFINS dos serviços.")
        End If

        If Tem_Servico AndAlso (Tudo OrElse Parte = Parte_Validacao.Imposto_ISS OrElse Parte = Parte_Validacao.Outro_Imposto_ISS) Then
            If String.IsNullOrWhiteSpace(L.ISS_Ind_Exigibilidade) Then Throw New Campo_Obrigatorio_Branco("Indicador de Exigibilidade", "Informe o indicador de exigibilidade do ISS.")
            If String.IsNullOrWhiteSpace(L.ISS_Ind_Incentivo_Fiscal) Then Throw New Campo_Obrigatorio_Branco("Indicador de Incentivo Fiscal", "Informe o indicador de incentivo fiscal do ISS.")
        End If
    End Sub

    Private Shared Sub Verificar_CFOP(Detalhe As Detalhes_Sub_Tabela(Of CFOP), Nome_Campo As String)
        If Detalhe IsNot Nothing AndAlso Not String.IsNullOrEmpty(Detalhe.Mensagem_Erro) Then
            Throw New Campo_Incorreto(Nome_Campo, Nome_Campo & ": " & Detalhe.Mensagem_Erro)
        End If
    End Sub
#End Region

#Region "Simulador"
    ''' <summary>The taxes of one item of Valor_Base under the operation being edited (the screen's "Recalcular").</summary>
    Public ReadOnly Property Controlador_Simulador As Simulador
        Get
            If _Controlador_Simulador Is Nothing Then _Controlador_Simulador = New Simulador(Me)
            Return _Controlador_Simulador
        End Get
    End Property

    ''' <summary>Computes the taxes of an item of Valor_Base with the rates of the operation being edited.</summary>
    Public Class Simulador
        Inherits JaltaRio_Classe_Dados.BindableBase

        Private ReadOnly _Dono As Classe_Classe_Imposto_Operacao

        Public Sub New(Dono As Classe_Classe_Imposto_Operacao)
            _Dono = Dono
        End Sub

        Public Property Valor_Base As Decimal = 100D
        Public Property Base_ICMS As Decimal
        Public Property Valor_ICMS As Decimal
        Public Property Valor_ICMS_Diferido As Decimal
        Public Property Base_ICMS_Subst As Decimal
        Public Property Valor_ICMS_Subst As Decimal
        Public Property Valor_IPI As Decimal
        Public Property Valor_PIS As Decimal
        Public Property Valor_COFINS As Decimal
        Public Property Valor_ISS As Decimal

        ''' <summary>
        ''' Recomputes every value from the current operation: the ICMS base reduced by its percentage, the deferred
        ''' part of the ICMS taken out, the substitution base of value plus IPI raised by the MVA (its ICMS less the
        ''' own ICMS), PIS, COFINS and ISS on the value; amounts rounded to cents.
        ''' </summary>
        Public Sub Recalcular_Valores()
            Dim L = _Dono.Linha
            If L Is Nothing Then Throw New InvalidOperationException("Não há operação para simular.")

            Valor_IPI = If(L.IPI_Calcula <> 0, Arredondar(Valor_Base * L.IPI_Percentual / 100D), 0D)
            Base_ICMS = Arredondar(Valor_Base * (1D - L.ICMS_Norm_Percentual_Base_Reduzida / 100D))
            Dim ICMS_Total As Decimal = If(L.ICMS_Calcula_Norm <> 0, Arredondar(Base_ICMS * L.ICMS_Percentual_Norm / 100D), 0D)
            Valor_ICMS_Diferido = Arredondar(ICMS_Total * L.ICMS_Norm_Percentual_Diferido / 100D)
            Valor_ICMS = ICMS_Total - Valor_ICMS_Diferido
            If L.ICMS_Calcula_Subst Then
                Base_ICMS_Subst = Arredondar((Valor_Base + Valor_IPI) * (1D + L.ICMS_Subst_Percentual_MVA / 100D))
                Valor_ICMS_Subst = Math.Max(0D, Arredondar(Base_ICMS_Subst * L.ICMS_Subst_Percentual_ICMS / 100D) - Valor_ICMS)
            Else
                Base_ICMS_Subst = 0D
                Valor_ICMS_Subst = 0D
            End If
            Valor_PIS = Arredondar(Valor_Base * L.PIS_Percentual_Norm / 100D)
            Valor_COFINS = Arredondar(Valor_Base * L.COFINS_Percentual_Norm / 100D)
            Valor_ISS = Arredondar(Valor_Base * L.ISS_Percentual / 100D)
            Envia_Propriedade_Alterada("")
        End Sub

        Private Shared Function Arredondar(Valor As Decimal) As Decimal
            Return Math.Round(Valor, 2, MidpointRounding.AwayFromZero)
        End Function
    End Class
#End Region

End Class

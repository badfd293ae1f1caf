Imports System.Reflection
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The filters of the accounts searches (Pesquisa_Filtro of Classe_Financeiro_Contas_v2): branch, cash register,
''' customer/supplier, seller, plan of accounts, cost centre, bank account, card administrator, the kinds of account
''' and the situations ticked, issue and due date ranges, cheque and card numbers. Aplicar narrows a query of
''' Financeiro_Contas by them.
''' </summary>
Public Class Classe_Financeiro_Contas_Filtros_v2
    Inherits BindableBase

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, Financeiro_Contas)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Caixa As New Detalhes_Sub_Tabela(Of Caixas, Financeiro_Contas)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For, Financeiro_Contas)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios, Financeiro_Contas)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Plano_Contas As New Detalhes_Sub_Tabela(Of Plano_Contas3, Financeiro_Contas)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Centro_Custos As New Detalhes_Sub_Tabela(Of Centro_Custo, Financeiro_Contas)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Conta_Bancaria As New Detalhes_Sub_Tabela(Of Contas_Bancarias, Financeiro_Contas)(Conexao, "Codigo", "Nome", "Ordem")
    ''' <summary>The supplier (bank) the cheques were sent to in custody or discount.</summary>
    Public ReadOnly Property Detalhe_Fornecedor_Custodia As New Detalhes_Sub_Tabela(Of Cli_For, Detalhe_Sub_Tabela_Padrao)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Adm_Cartao As New Detalhes_Sub_Tabela(Of Administradoras_Cartao, Financeiro_Contas)(Conexao, "Codigo", "Nome", "Codigo")
    ''' <summary>Only the card accounts of administrators of this brand.</summary>
    Public ReadOnly Property Detalhe_Bandeira As New Detalhes_Sub_Tabela(Of Bandeiras, Detalhe_Sub_Tabela_Padrao)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The layout of the search these filters belong to (its first fields and group of account kinds).</summary>
    Public Property Controlador_Financeiro_Contas_Filtros_Configuracoes As Classe_Financeiro_Contas_Filtros_Configuracoes_v2

    ''' <summary>Only the accounts of the register in Detalhe_Caixa.</summary>
    Public Property Check_Caixa As Boolean
    ''' <summary>Only the accounts of the bank account in Detalhe_Conta_Bancaria.</summary>
    Public Property Check_Banco As Boolean
    Public Property Check_Emissao As Boolean
    Public Property Data_Emissao_De As Date?
    Public Property Data_Emissao_Ate As Date?
    Public Property Check_Vencimento As Boolean
    Public Property Data_Vencimento_De As Date?
    Public Property Data_Vencimento_Ate As Date?
    Public Property Check_Numero_Cheque As Boolean
    Public Property Numero_Cheque As String
    Public Property Check_Numero_Cartao As Boolean
    Public Property Numero_Cartao As String

    Public Property Situacao_Em_Aberto As Boolean
    Public Property Situacao_Recebido As Boolean
    Public Property Situacao_Devolvido As Boolean
    ''' <summary>Cheques in custody at a bank (EM_CUSTODIA) / deposited (Depositada).</summary>
    Public Property Situacao_Custodiado As Boolean
    Public Property Situacao_Depositado As Boolean
    ''' <summary>Titles discounted at a bank (DESCONTADO): still open / written off, their debtor having paid the bank (with their payment date).</summary>
    Public Property Situacao_Descontado As Boolean
    Public Property Situacao_Descontado_Baixado As Boolean
    ''' <summary>Only accounts that came from a renegotiation.</summary>
    Public Property Situacao_Somente_Renegociados As Boolean
    ''' <summary>Only protested accounts.</summary>
    Public Property Protestado As Boolean

    Public Property Tipo_Conta_Cheque As Boolean
    Public Property Tipo_Conta_Boleto As Boolean
    Public Property Tipo_Conta_Carne As Boolean
    Public Property Tipo_Conta_Carteira As Boolean
    Public Property Tipo_Conta_Cartao_Credito As Boolean
    Public Property Tipo_Conta_Cartao_Debito As Boolean
    Public Property Tipo_Conta_Cartao_Convenio As Boolean

    ''' <summary>Cheques due after their issue day (pre-dated) only / due on it only.</summary>
    Public Property Somente_Cheque_Pre As Boolean
    Public Property Somente_Cheque_A_Vista As Boolean
    ''' <summary>With Lista_Cheques_Carnes: only the open ones of the cheques read.</summary>
    Public Property Somente_Cheques_Em_Aberto As Boolean
    ''' <summary>The CMC-7 keys of the cheques read, or the numbers of the carnê slips read; when not empty only they are searched.</summary>
    Public Property Lista_Cheques_Carnes As New List(Of String)
    ''' <summary>Leaves out the card accounts settled automatically.</summary>
    Public Property Exclui_Cartao_Baixa_Automatica As Boolean
    ''' <summary>The search needs a custody/discount supplier (Detalhe_Cli_For) / a bank account.</summary>
    Public Property Por_Fornecedor_Custodia_Obrigatorio As Boolean
    Public Property Por_Banco_Obrigatorio As Boolean

    Public ReadOnly Property Existe_Tipo_Conta_Marcado As Boolean
        Get
            Return Tipo_Conta_Cheque OrElse Tipo_Conta_Boleto OrElse Tipo_Conta_Carne OrElse Tipo_Conta_Carteira OrElse
                   Tipo_Conta_Cartao_Credito OrElse Tipo_Conta_Cartao_Debito OrElse Tipo_Conta_Cartao_Convenio
        End Get
    End Property

    Public ReadOnly Property Existe_Situacao_Marcada As Boolean
        Get
            Return Situacao_Em_Aberto OrElse Situacao_Recebido OrElse Situacao_Devolvido OrElse Situacao_Custodiado OrElse Situacao_Depositado OrElse
                   Situacao_Descontado OrElse Situacao_Descontado_Baixado
        End Get
    End Property

#Region "Valores iniciais"
    Private ReadOnly _Valores_Iniciais As New Dictionary(Of PropertyInfo, Object)

    Private Function Propriedades_Simples() As IEnumerable(Of PropertyInfo)
        Return GetType(Classe_Financeiro_Contas_Filtros_v2).GetProperties().
            Where(Function(P) P.CanWrite AndAlso (P.PropertyType Is GetType(Boolean) OrElse P.PropertyType Is GetType(Date?) OrElse P.PropertyType Is GetType(String)))
    End Function

    ''' <summary>Keeps the values the screen set up as the ones Limpar_Valores_E_Setar_Valores_Iniciais goes back to.</summary>
    Public Sub Gravar_Valores_Iniciais_Das_Propriedades()
        _Valores_Iniciais.Clear()
        For Each P In Propriedades_Simples()
            _Valores_Iniciais(P) = P.GetValue(Me, Nothing)
        Next
    End Sub

    ''' <summary>Clears every filter and puts back the values kept by Gravar_Valores_Iniciais_Das_Propriedades.</summary>
    Public Sub Limpar_Valores_E_Setar_Valores_Iniciais()
        For Each P In Propriedades_Simples()
            Dim Valor As Object = Nothing
            If Not _Valores_Iniciais.TryGetValue(P, Valor) AndAlso P.PropertyType Is GetType(Boolean) Then Valor = False
            P.SetValue(Me, Valor, Nothing)
            Envia_Propriedade_Alterada(P.Name)
        Next
        Lista_Cheques_Carnes.Clear()
        For Each D As Detalhes_Sub_Tabela In {Detalhe_Cli_For, Detalhe_Fornecedor_Custodia, Detalhe_Vendedor, Detalhe_Plano_Contas, Detalhe_Centro_Custos, Detalhe_Conta_Bancaria, Detalhe_Adm_Cartao, Detalhe_Bandeira}
            D.Inicializar()
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Raises the validation exception of the first filter left incomplete: a date range with one end only or
    ''' with the start after the end, a required supplier or bank account left empty.
    ''' </summary>
    Public Sub Validar()
        Validar_Periodo(Check_Emissao, Data_Emissao_De, Data_Emissao_Ate, "Data de Emissão")
        Validar_Periodo(Check_Vencimento, Data_Vencimento_De, Data_Vencimento_Ate, "Data de Vencimento")
        If Por_Fornecedor_Custodia_Obrigatorio AndAlso Ordem_Informada(Detalhe_Fornecedor_Custodia) = 0 Then Throw New Campo_Obrigatorio_Branco("Fornecedor")
        If Por_Banco_Obrigatorio AndAlso Ordem_Informada(Detalhe_Conta_Bancaria) = 0 Then Throw New Campo_Obrigatorio_Branco("Conta Bancária")
    End Sub

    Private Shared Sub Validar_Periodo(Marcado As Boolean, De As Date?, Ate As Date?, Nome As String)
        If Not Marcado Then Exit Sub
        If De Is Nothing AndAlso Ate IsNot Nothing Then Throw New Campo_Obrigatorio_Branco(Nome & " Inicial")
        If Ate Is Nothing AndAlso De IsNot Nothing Then Throw New Campo_Obrigatorio_Branco(Nome & " Final")
        If De IsNot Nothing AndAlso De > Ate Then
            Throw New Campo_Incorreto(Nome & " Inicial", "O campo '" & Nome & " Inicial' não pode ser superior ao campo '" & Nome & " Final'. Favor corrigir.")
        End If
    End Sub

    Private Shared Function Ordem_Informada(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>The code an enumerated value is stored with in Financeiro_Contas.</summary>
    Public Shared Function Codigo([Enum] As System.Enum) As String
        Return CStr(Ex_Enumeradores.Ler_Codigo([Enum]))
    End Function

    ''' <summary>The codes (Tipo) of the cheque kinds of account: cheque, pre-dated, on sight and on term.</summary>
    Public Shared Function Codigos_Cheque() As List(Of String)
        Return {Tipos_Conta.Cheque, Tipos_Conta.Cheque_Pre, Tipos_Conta.Cheque_A_Vista, Tipos_Conta.Cheque_Prazo}.Select(Function(T) Codigo(T)).ToList()
    End Function

    ''' <summary>The codes (Tipo) of the card kinds of account: credit, debit and agreement cards, and Cartoes.</summary>
    Public Shared Function Codigos_Cartao() As List(Of String)
        Return {Tipos_Conta.Cart_o_de_Cr_dito, Tipos_Conta.Cart_o_de_D_bito, Tipos_Conta.Cart_o_de_Conv_nio, Tipos_Conta.Cartoes}.Select(Function(T) Codigo(T)).ToList()
    End Function

    ''' <summary>The codes (Tipo) of the booklet kinds of account: Carne and Carnê.</summary>
    Public Shared Function Codigos_Carne() As List(Of String)
        Return {Tipos_Conta.Carne, Tipos_Conta.Carnê}.Select(Function(T) Codigo(T)).ToList()
    End Function

    ''' <summary>The codes (Tipo) of the kinds of account ticked.</summary>
    Public Function Tipos_Marcados() As List(Of String)
        Dim Tipos As New List(Of String)
        If Tipo_Conta_Cheque Then Tipos.AddRange({Codigo(Tipos_Conta.Cheque), Codigo(Tipos_Conta.Cheque_Pre), Codigo(Tipos_Conta.Cheque_A_Vista), Codigo(Tipos_Conta.Cheque_Prazo)})
        If Tipo_Conta_Boleto Then Tipos.Add(Codigo(Tipos_Conta.Boleto))
        If Tipo_Conta_Carne Then Tipos.AddRange(Codigos_Carne())
        If Tipo_Conta_Carteira Then Tipos.Add(Codigo(Tipos_Conta.Carteira))
        If Tipo_Conta_Cartao_Credito Then Tipos.Add(Codigo(Tipos_Conta.Cart_o_de_Cr_dito))
        If Tipo_Conta_Cartao_Debito Then Tipos.Add(Codigo(Tipos_Conta.Cart_o_de_D_bito))
        If Tipo_Conta_Cartao_Convenio Then Tipos.Add(Codigo(Tipos_Conta.Cart_o_de_Conv_nio))
        Return Tipos
    End Function

    ''' <summary>The codes (Situacao) of the situations ticked.</summary>
    Public Function Situacoes_Marcadas() As List(Of String)
        Dim Situacoes As New List(Of String)
        If Situacao_Em_Aberto OrElse Somente_Cheques_Em_Aberto Then Situacoes.Add(Codigo(Situacao_Conta.Em_Aberto))
        If Situacao_Recebido Then Situacoes.Add(Codigo(Situacao_Conta.Efetivada))
        If Situacao_Devolvido Then Situacoes.Add(Codigo(Situacao_Conta.Devolvido))
        If Situacao_Custodiado Then Situacoes.Add(Codigo(Situacao_Conta.EM_CUSTODIA))
        If Situacao_Depositado Then Situacoes.Add(Codigo(Situacao_Conta.Depositada))
        If Situacao_Descontado OrElse Situacao_Descontado_Baixado Then Situacoes.Add(Codigo(Situacao_Conta.DESCONTADO))
        Return Situacoes
    End Function

    ''' <summary>Narrows the accounts of the query by the filters set.</summary>
    Public Function Aplicar(Consulta As IQueryable(Of Financeiro_Contas)) As IQueryable(Of Financeiro_Contas)
        If Lista_Cheques_Carnes.Count > 0 Then
            Dim Chaves = Lista_Cheques_Carnes.ToList()
            ' A carnê slip is read as its account's number; a cheque's CMC-7 key is too long to be one.
            Dim Ordens As New List(Of Integer)
            For Each Chave In Chaves
                Dim Ordem As Integer
                If Integer.TryParse(Chave, Ordem) Then Ordens.Add(Ordem)
            Next
            Consulta = Consulta.Where(Function(C) Chaves.Contains(C.Cheque_Chave_Unica) OrElse Ordens.Contains(C.Ordem))
            If Somente_Cheques_Em_Aberto Then
                Dim Aberto = Codigo(Situacao_Conta.Em_Aberto)
                Consulta = Consulta.Where(Function(C) C.Situacao = Aberto)
            End If
            Return Consulta
        End If

        Dim Filial = Ordem_Informada(Detalhe_Filial)
        If Filial <> 0 Then Consulta = Consulta.Where(Function(C) C.Ordem_Filial = Filial)
        Dim Caixa = Ordem_Informada(Detalhe_Caixa)
        If Check_Caixa AndAlso Caixa <> 0 Then Consulta = Consulta.Where(Function(C) C.Ordem_Caixa = Caixa)
        Dim Cli_For = Ordem_Informada(Detalhe_Cli_For)
        If Cli_For <> 0 Then Consulta = Consulta.Where(Function(C) C.Ordem_Cli_For = Cli_For)
        Dim Fornecedor_Custodia = Ordem_Informada(Detalhe_Fornecedor_Custodia)
        If Fornecedor_Custodia <> 0 Then Consulta = Consulta.Where(Function(C) C.Ordem_Fornecedor_Custodia_Desconto = Fornecedor_Custodia)
        Dim Vendedor = Ordem_Informada(Detalhe_Vendedor)
        If Vendedor <> 0 Then Consulta = Consulta.Where(Function(C) C.Ordem_Vendedor1 = Vendedor OrElse C.Ordem_Vendedor2 = Vendedor)
        Dim Plano = Ordem_Informada(Detalhe_Plano_Contas)
        If Plano <> 0 Then Consulta = Consulta.Where(Function(C) C.Ordem_Plano_Contas3 = Plano)
        Dim Centro = Ordem_Informada(Detalhe_Centro_Custos)
        If Centro <> 0 Then Consulta = Consulta.Where(Function(C) C.Ordem_Centro_Custo = Centro)
        Dim Banco = Ordem_Informada(Detalhe_Conta_Bancaria)
        If (Check_Banco OrElse Por_Banco_Obrigatorio) AndAlso Banco <> 0 Then Consulta = Consulta.Where(Function(C) C.Ordem_Conta_Bancaria = Banco)
        Dim Administradora = If(Detalhe_Adm_Cartao.Valor_Salvar Is Nothing, "", CStr(Detalhe_Adm_Cartao.Valor_Salvar).Trim())
        If Administradora <> "" Then Consulta = Consulta.Where(Function(C) C.Codigo_Administradoras_Cartao = Administradora)
        Dim Bandeira = Ordem_Informada(Detalhe_Bandeira)
        If Bandeira <> 0 Then
            Dim Da_Bandeira As List(Of String)
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Da_Bandeira = Contexto.Set(Of Administradoras_Cartao)().Where(Function(A) A.Ordem_Bandeira = Bandeira).Select(Function(A) A.Codigo).ToList()
            End Using
            Consulta = Consulta.Where(Function(C) Da_Bandeira.Contains(C.Codigo_Administradoras_Cartao))
        End If

        If Check_Emissao AndAlso Data_Emissao_De.HasValue Then
            Dim De = Data_Emissao_De.Value.Date, Ate = If(Data_Emissao_Ate, Data_Emissao_De).Value.Date.AddDays(1)
            Consulta = Consulta.Where(Function(C) C.Data_Emissao >= De AndAlso C.Data_Emissao < Ate)
        End If
        If Check_Vencimento AndAlso Data_Vencimento_De.HasValue Then
            Dim De = Data_Vencimento_De.Value.Date, Ate = If(Data_Vencimento_Ate, Data_Vencimento_De).Value.Date.AddDays(1)
            Consulta = Consulta.Where(Function(C) C.Data_Vencimento >= De AndAlso C.Data_Vencimento < Ate)
        End If
        If Check_Numero_Cheque AndAlso Not String.IsNullOrWhiteSpace(Numero_Cheque) Then
            Dim Numero = Numero_Cheque.Trim()
            Consulta = Consulta.Where(Function(C) C.Cheque_Numero = Numero)
        End If
        If Check_Numero_Cartao AndAlso Not String.IsNullOrWhiteSpace(Numero_Cartao) Then
            Dim Numero = Numero_Cartao.Trim()
            Consulta = Consulta.Where(Function(C) C.Cartao_Numero = Numero)
        End If

        Dim Tipos = Tipos_Marcados()
        If Tipos.Count > 0 Then Consulta = Consulta.Where(Function(C) Tipos.Contains(C.Tipo))
        Dim Situacoes = Situacoes_Marcadas()
        If Situacoes.Count > 0 Then Consulta = Consulta.Where(Function(C) Situacoes.Contains(C.Situacao))
        ' A discounted title is written off when its debtor paid the bank: it keeps DESCONTADO, with its payment date.
        Dim Descontado = Codigo(Situacao_Conta.DESCONTADO)
        If Situacao_Descontado AndAlso Not Situacao_Descontado_Baixado Then Consulta = Consulta.Where(Function(C) C.Situacao <> Descontado OrElse Not C.Data_Pagamento.HasValue)
        If Situacao_Descontado_Baixado AndAlso Not Situacao_Descontado Then Consulta = Consulta.Where(Function(C) C.Situacao <> Descontado OrElse C.Data_Pagamento.HasValue)
        If Situacao_Somente_Renegociados Then Consulta = Consulta.Where(Function(C) If(C.Ordem_Renegociado_Agrupado, 0) <> 0)
        If Protestado Then Consulta = Consulta.Where(Function(C) C.Protestado)
        If Exclui_Cartao_Baixa_Automatica Then Consulta = Consulta.Where(Function(C) Not C.Baixa_Automatica)
        If Somente_Cheque_Pre Then Consulta = Consulta.Where(Function(C) C.Data_Vencimento > C.Data_Emissao)
        If Somente_Cheque_A_Vista Then Consulta = Consulta.Where(Function(C) C.Data_Vencimento <= C.Data_Emissao)
        Return Consulta
    End Function

End Class

Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The cheques of a settlement: Adicionar_Cheque divides Valor into Quantidade_Parcelas cheques of the bank,
''' branch, account and first number typed (the numbers follow on), dated as the installments of
''' Classe_Formas_Recebimento_Pagamento_Parcela_v2; Ler_Codigo_Barras_Cheque fills bank, branch, account and number
''' from the CMC-7 line in Codigo_Barras.
''' </summary>
Public Class Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2
    Inherits Classe_Formas_Recebimento_Pagamento_Parcela_v2

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For, Financeiro_Formas_Recebimento_Pagamento_Contas_v2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Banco As New Detalhes_Sub_Tabela(Of Bancos, Financeiro_Formas_Recebimento_Pagamento_Contas_v2)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The kind the cheques are entered as (cheque, pre-dated, on sight).</summary>
    Public Property Tipo_Conta As Tipos_Conta = Tipos_Conta.Cheque
    Public Property Permite_Cheque_Cliente As Boolean
    Public Property Permite_Cheque_Parcelamento As Boolean = True
    Public Property Permite_Alterar_Intervalo As Boolean = True
    Public Property Permite_Apenas_Um_Cheque_Por_Vez As Boolean
    Public Property Permite_Apenas_Cheques_A_Vista As Boolean
    ''' <summary>Only cheques dated after today are accepted.</summary>
    Public Property Cheques_Aceitar_Apenas_Pre_Datados As Boolean
    ''' <summary>The most cheques one entry may be divided into (0: no limit).</summary>
    Public Property Cheques_Quantidade_Maxima As Integer

    Public Property Agencia_Cheque As String
    Public Property Conta_Cheque As String
    Public Property Codigo_Cheque As String
    Public Property Codigo_Barras As String

    Public Sub New(Tipo_RecPag As Pagar_Receber, Optional Permite_Cheque_Cliente As Boolean = False)
        MyBase.New(Tipo_RecPag)
        Me.Permite_Cheque_Cliente = Permite_Cheque_Cliente
    End Sub

    ''' <summary>
    ''' Adds the cheques typed: Valor divided into Quantidade_Parcelas cheques (one only when parcelling is not
    ''' allowed), numbered from Codigo_Cheque on (a cheque paid on the bank account chosen). Raises Campo_Obrigatorio_Branco for a missing value, account, bank or
    ''' number, Valor_Fora_Limites past the most cheques or days allowed (the settings', else Cheques_Quantidade_Maxima), Campo_Incorreto for a cheque not dated after
    ''' today when only pre-dated ones are accepted.
    ''' </summary>
    Public Sub Adicionar_Cheque()
        If Not Permite_Cheque_Parcelamento OrElse Permite_Apenas_Um_Cheque_Por_Vez OrElse Permite_Apenas_Cheques_A_Vista Then Quantidade_Parcelas = 1
        Validar_Parcelas(If(Configuracoes Is Nothing, Cheques_Quantidade_Maxima, Configuracoes.Cheques_Quantidade_Maxima),
                         If(Configuracoes Is Nothing, 0, Configuracoes.Cheques_Maxima_Dias))
        If Tipo_RecPag = Pagar_Receber.Pagar Then Tomar_Conta_Bancaria()
        If Detalhe_Banco.Valor_Salvar Is Nothing OrElse Val(Detalhe_Banco.Valor_Salvar) = 0 Then Throw New Campo_Obrigatorio_Branco("Banco")
        If String.IsNullOrWhiteSpace(Codigo_Cheque) Then Throw New Campo_Obrigatorio_Branco("Número")
        If Cheques_Aceitar_Apenas_Pre_Datados AndAlso If(Data_Inicial, Date.Today).Date <= Date.Today Then
            Throw New Campo_Incorreto("Data", "Só são aceitos cheques pré-datados.")
        End If

        Dim Tipo = If(Permite_Apenas_Cheques_A_Vista, Tipos_Conta.Cheque_A_Vista, Tipo_Conta)
        If Tipo_RecPag = Pagar_Receber.Receber Then Verificar_Permissoes(Tipo)
        Completar_Cheques(Gerar_Parcelas(Tipo))
    End Sub

    ''' <summary>
    ''' Adds the cheques of Valor divided by the payment plan of the price table (Ordem_Tabela_Preco), numbered from
    ''' Codigo_Cheque on. Raises Campo_Obrigatorio_Branco for a missing value, bank or number, Campo_Incorreto when
    ''' the table has no plan.
    ''' </summary>
    Public Sub Dividir_Pela_Tabela_Preco()
        If Valor <= 0 Then Throw New Campo_Obrigatorio_Branco("Valor")
        If Detalhe_Banco.Valor_Salvar Is Nothing OrElse Val(Detalhe_Banco.Valor_Salvar) = 0 Then Throw New Campo_Obrigatorio_Branco("Banco")
        If String.IsNullOrWhiteSpace(Codigo_Cheque) Then Throw New Campo_Obrigatorio_Branco("Número")
        If Tipo_RecPag = Pagar_Receber.Receber Then Verificar_Permissoes(Tipo_Conta)
        Completar_Cheques(Dividir_Pelo_Plano(Plano_Tabela(Ordem_Tabela_Preco), Tipo_Conta))
    End Sub

    ''' <summary>
    ''' A cheque paid is the company's own, drawn on the bank account chosen (Detalhe_Conta_Bancaria): it takes that
    ''' account's bank, branch and number. Raises Campo_Obrigatorio_Branco (field Conta) when no account is chosen.
    ''' </summary>
    Private Sub Tomar_Conta_Bancaria()
        Dim Conta = Detalhe_Conta_Bancaria.Linha_Detalhe
        If Conta Is Nothing Then Throw New Campo_Obrigatorio_Branco("Conta")
        Detalhe_Banco.Valor_Salvar = Conta.Ordem_Banco
        Agencia_Cheque = Conta.Agencia
        Conta_Cheque = Conta.Numero_Conta
    End Sub

    ''' <summary>Gives the cheques added the bank, branch, account and customer typed, numbered from Codigo_Cheque on.</summary>
    Private Sub Completar_Cheques(Cheques As IEnumerable(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2))
        Dim Numero As Long = CLng(Val(Codigo_Cheque))
        Dim Digitos = Codigo_Cheque.Trim().Length
        For Each Cheque In Cheques
            Cheque.Ordem_Banco = CInt(Val(Detalhe_Banco.Valor_Salvar))
            Cheque.Agencia = Agencia_Cheque
            Cheque.Conta = Conta_Cheque
            Cheque.Cheque_Numero = (Numero + Cheque.Numero_Parcela - 1).ToString().PadLeft(Digitos, "0"c)
            Cheque.Ordem_Cli_For = CInt(Val(If(Detalhe_Cliente.Valor_Salvar, 0)))
            Cheque.Ordem_Conta_Bancaria = CInt(Val(If(Detalhe_Conta_Bancaria.Valor_Salvar, 0)))
            If Cheque.Numero_Parcela = 1 Then Cheque.Cheque_Chave_Unica = _Chave_Lida
        Next
        _Chave_Lida = Nothing
        Limpar_Propriedades()
    End Sub

    Private _Chave_Lida As String

    ''' <summary>
    ''' Reads the CMC-7 line in Codigo_Barras into bank, branch, account and cheque number. False when it is not a
    ''' valid line or its bank is not registered.
    ''' </summary>
    Public Function Ler_Codigo_Barras_Cheque() As Boolean
        Dim Leitura As New Classe_Cheques
        If Not Leitura.Ler_Codigo_Barras(Codigo_Barras) Then Return False
        Dim Banco = Detalhe_Banco.Buscar("Codigo", Leitura.Banco)
        If Banco Is Nothing Then Banco = Detalhe_Banco.Buscar("Codigo", CInt(Leitura.Banco).ToString())
        If Banco Is Nothing Then Return False
        Detalhe_Banco.Valor_Salvar = Banco.Ordem
        Agencia_Cheque = Leitura.Agencia
        Conta_Cheque = Leitura.Conta
        Codigo_Cheque = Leitura.Numero_Cheque
        _Chave_Lida = Leitura.Chave_Unica
        Envia_Propriedade_Alterada("")
        Return True
    End Function

    ''' <summary>Takes the cheques given out of the list.</summary>
    Public Sub Remover_Cheques(Cheques As IEnumerable(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2))
        Remover_Contas(Cheques)
    End Sub

    Public Overrides Sub Limpar_Propriedades()
        MyBase.Limpar_Propriedades()
        Codigo_Cheque = ""
        Codigo_Barras = ""
        Envia_Propriedade_Alterada("Codigo_Cheque")
        Envia_Propriedade_Alterada("Codigo_Barras")
    End Sub

End Class

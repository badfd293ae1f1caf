Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' One receipt for several accounts of a customer: the receivables of the customer in the branch settled in a
''' receipt period (Efetivados), still open and due in a due-date period (Nao_efetivados), or both, detailed one a
''' line or summed up, with the balance still open.
''' </summary>
Public Class Classe_Financeiro_Recibos_Varias_Contas
    Inherits BindableBase

    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For, Detalhe_Sub_Tabela_Padrao)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, Detalhe_Sub_Tabela_Padrao)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public Property Data_Recebimento_Inicial As Date? = Date.Today
    Public Property Data_Recebimento_Final As Date? = Date.Today
    Public Property Data_Vencimento_Inicial As Date?
    Public Property Data_Vencimento_Final As Date?
    Public Property Tipo_Efetivacao As Efetivado_Opcoes = Efetivado_Opcoes.Efetivados
    ''' <summary>The accounts a receipt may be made of (Tipo_Efetivacao): settled, open or both.</summary>
    Public ReadOnly Property Itens_Origem_Recibo As Array
        Get
            Return [Enum].GetValues(GetType(Efetivado_Opcoes))
        End Get
    End Property
    Public Property Detalhar_Contas As Boolean = True
    ''' <summary>The customer's accounts still open (the receipt's balance line).</summary>
    Public Property Lista_Contas_Em_Aberto As List(Of Financeiro_Contas)

    Public Sub New()
        If Ambiente.Filial_Atual.Instancia IsNot Nothing Then
            Detalhe_Filial.Desabilita_Buscas = True
            Detalhe_Filial.Valor_Salvar = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
            Detalhe_Filial.Valor_Chave = Ambiente.Filial_Atual.Instancia.Codigo
            Detalhe_Filial.Valor_Detalhe = CStr(Ambiente.Filial_Atual.Instancia.Nome)
            Detalhe_Filial.Desabilita_Buscas = False
        End If
    End Sub

    Private Shared Function Ordem(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>
    ''' Makes the receipt of the customer's accounts of the periods chosen (Incluir_Saldo: with the balance still
    ''' open). Raises Campo_Obrigatorio_Branco without a customer or a period, Lista_Esta_Vazia when no account is
    ''' found.
    ''' </summary>
    Public Function Gerar_Recibo(Optional Incluir_Saldo As Boolean = True) As Classe_Financeiro_Recibos
        Dim Cliente = Ordem(Detalhe_Cliente), Filial = Ordem(Detalhe_Filial)
        If Cliente = 0 Then Throw New Campo_Obrigatorio_Branco("Cliente")
        Dim Efetivados = Tipo_Efetivacao <> Efetivado_Opcoes.Nao_efetivados
        Dim Abertos = Tipo_Efetivacao <> Efetivado_Opcoes.Efetivados
        If Efetivados AndAlso Data_Recebimento_Inicial Is Nothing Then Throw New Campo_Obrigatorio_Branco("Data Recebimento Inicial")
        If Efetivados AndAlso Data_Recebimento_Final Is Nothing Then Throw New Campo_Obrigatorio_Branco("Data Recebimento Final")

        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Efetivada = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada)
        Dim Contas As New List(Of Financeiro_Contas)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Do_Cliente = Contexto.Set(Of Financeiro_Contas)().AsNoTracking().Where(Function(C) C.Ordem_Cli_For = Cliente AndAlso C.Pagar_Receber = Receber AndAlso
                                                                                           (Filial = 0 OrElse C.Ordem_Filial = Filial))
            If Efetivados Then
                Dim De = Data_Recebimento_Inicial.Value.Date, Ate = Data_Recebimento_Final.Value.Date.AddDays(1)
                Contas.AddRange(Do_Cliente.Where(Function(C) C.Situacao = Efetivada AndAlso C.Data_Pagamento >= De AndAlso C.Data_Pagamento < Ate).ToList())
            End If
            If Abertos Then
                Dim Consulta = Do_Cliente.Where(Function(C) C.Situacao = Aberto)
                If Data_Vencimento_Inicial.HasValue Then
                    Dim De = Data_Vencimento_Inicial.Value.Date
                    Consulta = Consulta.Where(Function(C) C.Data_Vencimento >= De)
                End If
                If Data_Vencimento_Final.HasValue Then
                    Dim Ate = Data_Vencimento_Final.Value.Date.AddDays(1)
                    Consulta = Consulta.Where(Function(C) C.Data_Vencimento < Ate)
                End If
                Contas.AddRange(Consulta.ToList())
            End If
            Lista_Contas_Em_Aberto = Do_Cliente.Where(Function(C) C.Situacao = Aberto).ToList()
        End Using
        If Contas.Count = 0 Then Throw New Lista_Esta_Vazia("Contas", "Nenhuma conta do cliente nos períodos informados.")

        Dim Recibo As New Classe_Financeiro_Recibos(Tela_De_Origem.Contas_A_Receber, False) With {.Lista_Contas_Em_Aberto = Lista_Contas_Em_Aberto}
        Recibo.Gerar(Contas.OrderBy(Function(C) C.Data_Vencimento).Cast(Of IFinanceiro_Contas)(), Incluir_Saldo, Detalhar_Contas)
        Return Recibo
    End Function

End Class

Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The tabs of the cash register movement (Classe_Movimento_Caixa_v2): money and vouchers put in or taken
''' out (with the accounts they pay or receive, or sent to another register or a bank account), and cheques and
''' card slips added to the register or taken from it (to another register, a bank account, or out). Each tab
''' writes its part when the movement is confirmed (Gravar).
''' </summary>
Public Class Classe_Caixa_Movimento_v2

    Private Shared Function Codigo(Valor As System.Enum) As String
        Return Classe_Financeiro_Contas_Filtros_v2.Codigo(Valor)
    End Function

    Private Shared Function Ordem_De(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>What a tab has in common: the branch and register its taking goes to.</summary>
    Public MustInherit Class Controlador_Aba
        Inherits BindableBase

        Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, Financeiro_Contas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
        Public ReadOnly Property Detalhe_Caixa As New Detalhes_Sub_Tabela(Of Caixas, Financeiro_Contas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

        ''' <summary>The register what is taken goes to (0: none).</summary>
        Protected ReadOnly Property Caixa_Destino As Integer
            Get
                Return Ordem_De(Detalhe_Caixa)
            End Get
        End Property

        ''' <summary>Empties the tab.</summary>
        Public Overridable Sub Limpar_Valores()
            Detalhe_Filial.Valor_Salvar = Nothing
            Detalhe_Caixa.Valor_Salvar = Nothing
            Envia_Propriedade_Alterada("")
        End Sub

        ''' <summary>Checks the tab before anything is written (Campo_Obrigatorio_Branco / Campo_Incorreto).</summary>
        Public Overridable Sub Validar(Ordem_Caixa As Integer)
            If Caixa_Destino <> 0 AndAlso Caixa_Destino = Ordem_Caixa Then Throw New Campo_Incorreto("Caixa", "O caixa de destino deve ser outro.")
        End Sub

        ''' <summary>Writes the tab's part of the movement of the register Ordem_Caixa.</summary>
        Friend MustOverride Sub Gravar(Contexto As S9DbContext, Ordem_Filial As Integer, Ordem_Caixa As Integer, Usuario As Integer, Data As Date, Descricao As String)
    End Class

#Region "Dinheiro e vale"

    ''' <summary>
    ''' Money or vouchers put in or taken out (Acao, Valor); Opcao_Retirada tells what for: the accounts typed in
    ''' the tab's list (Controlador_Financeiro_Conta) are received or paid with it. Taken out to another register
    ''' (Detalhe_Caixa) it is a transfer between the registers.
    ''' </summary>
    Public MustInherit Class Controlador_Aba_Especie
        Inherits Controlador_Aba

        Private _Acao As Credito_Debito = Credito_Debito.Caixa_Sem_Movimento
        Private _Valor As Decimal
        Private _Opcao_Retirada As Opcoes_Informacoes_Dinheiro_Vale_Debito = Opcoes_Informacoes_Dinheiro_Vale_Debito.Conta_Paga

        ''' <summary>The accounts paid or received with the money of the tab (Lista) and the one being typed (Linha).</summary>
        Public ReadOnly Property Controlador_Financeiro_Conta As New Classe_Financeiro_Contas_Lancamento_v2(Pagar_Receber.Pagar, Tela_De_Origem.Caixa_Movimentacao)

        Public Sub New()
            Controlador_Financeiro_Conta.Inicia_Lista_Nao_Editavel(Of Financeiro_Contas)()
        End Sub

        Public Property Acao As Credito_Debito
            Get
                Return _Acao
            End Get
            Set(value As Credito_Debito)
                SetProperty(_Acao, value)
            End Set
        End Property

        Public Property Valor As Decimal
            Get
                Return _Valor
            End Get
            Set(value As Decimal)
                SetProperty(_Valor, value)
            End Set
        End Property

        Public Property Opcao_Retirada As Opcoes_Informacoes_Dinheiro_Vale_Debito
            Get
                Return _Opcao_Retirada
            End Get
            Set(value As Opcoes_Informacoes_Dinheiro_Vale_Debito)
                SetProperty(_Opcao_Retirada, value)
            End Set
        End Property

        ''' <summary>1 for what comes into the register (Credito, Entrar_Caixa), -1 for what goes out (Debito, Sair_Caixa), else 0.</summary>
        Public Shared Function Sinal(Acao As Credito_Debito) As Integer
            Select Case Acao
                Case Credito_Debito.Credito, Credito_Debito.Entrar_Caixa : Return 1
                Case Credito_Debito.Debito, Credito_Debito.Sair_Caixa : Return -1
                Case Else : Return 0
            End Select
        End Function

        Private ReadOnly Property Contas As IEnumerable(Of Financeiro_Contas)
            Get
                Return Controlador_Financeiro_Conta.Lista.Cast(Of Financeiro_Contas)()
            End Get
        End Property

        ''' <summary>
        ''' Puts the account being typed in the list (then a new one is started): raises Campo_Obrigatorio_Branco
        ''' (fields Cliente / Fornecedor, Plano 3, Descrição, Valor) for what it lacks. The tab's value becomes the
        ''' total of the list.
        ''' </summary>
        Public Sub Adiciona_Lista_Contas_Grid()
            With Controlador_Financeiro_Conta
                If .Linha Is Nothing Then .Linha = New Financeiro_Contas
                Dim Recebida = Opcao_Retirada = Opcoes_Informacoes_Dinheiro_Vale_Debito.Conta_Recebida
                If Ordem_De(.Detalhe_Cli_For) = 0 Then Throw New Campo_Obrigatorio_Branco(If(Recebida, "Cliente", "Fornecedor"))
                If Ordem_De(.Detalhe_Plano_Contas3) = 0 Then Throw New Campo_Obrigatorio_Branco("Plano 3")
                If String.IsNullOrWhiteSpace(.Linha.Descricao) Then Throw New Campo_Obrigatorio_Branco("Descrição")
                If .Linha.Valor_Total <= 0 Then Throw New Campo_Obrigatorio_Branco("Valor")
                Dim Conta = .Linha
                Conta.Pagar_Receber = Codigo(If(Recebida, Pagar_Receber.Receber, Pagar_Receber.Pagar))
                Conta.Ordem_Cli_For = Ordem_De(.Detalhe_Cli_For)
                Conta.Ordem_Plano_Contas3 = Ordem_De(.Detalhe_Plano_Contas3)
                Conta.Ordem_Centro_Custo = Ordem_De(.Detalhe_Centro_De_Custo)
                If Conta.Valor_Base = 0 Then Conta.Valor_Base = Conta.Valor_Total
                .Lista.Add(Conta)
                .Linha = New Financeiro_Contas
            End With
            Valor = Contas.Sum(Function(C) C.Valor_Total)
        End Sub

        ''' <summary>Takes the accounts given out of the list; the tab's value becomes the total of what is left.</summary>
        Public Sub Excluir_Conta_Paga(Contas_Excluir As IEnumerable(Of Financeiro_Contas))
            For Each Conta In Contas_Excluir.ToList()
                Controlador_Financeiro_Conta.Lista.Remove(Conta)
            Next
            Valor = Contas.Sum(Function(C) C.Valor_Total)
        End Sub

        Public Overrides Sub Limpar_Valores()
            Acao = Credito_Debito.Caixa_Sem_Movimento
            Valor = 0
            Controlador_Financeiro_Conta.Inicia_Lista_Nao_Editavel(Of Financeiro_Contas)()
            Controlador_Financeiro_Conta.Linha = New Financeiro_Contas
            MyBase.Limpar_Valores()
        End Sub

        Public Overrides Sub Validar(Ordem_Caixa As Integer)
            MyBase.Validar(Ordem_Caixa)
            If Valor < 0 Then Throw New Campo_Incorreto("Valor", "O valor não pode ser negativo.")
            If Valor > 0 AndAlso Sinal(Acao) = 0 Then Throw New Campo_Obrigatorio_Branco("Ação", "Informe se o valor entra ou sai do caixa.")
            If Caixa_Destino <> 0 AndAlso Sinal(Acao) > 0 Then Throw New Campo_Incorreto("Caixa", "Só o que sai do caixa vai para outro caixa.")
        End Sub

        ''' <summary>Sets the value moved on the register's record (money or vouchers).</summary>
        Protected MustOverride Sub Atribuir_Valor(Registro As Financeiro_Formas_Recebimento_Pagamento_v2, Valor As Decimal)
        ''' <summary>Sets the value moved on a transfer between registers (money or vouchers).</summary>
        Protected MustOverride Sub Atribuir_Valor(Transferencia As Caixas_Sangria, Valor As Decimal)

        Friend Overrides Sub Gravar(Contexto As S9DbContext, Ordem_Filial As Integer, Ordem_Caixa As Integer, Usuario As Integer, Data As Date, Descricao As String)
            If Valor <= 0 OrElse Sinal(Acao) = 0 Then Exit Sub
            If Caixa_Destino <> 0 Then
                Dim Transferencia As New Caixas_Sangria With {.Ordem_Caixa = Ordem_Caixa, .Ordem_Caixa_Destino = Caixa_Destino, .Ordem_Funcionario = Usuario, .Data = Data}
                Atribuir_Valor(Transferencia, Valor)
                Contexto.Set(Of Caixas_Sangria)().Add(Transferencia)
                Exit Sub
            End If
            Dim Registro As New Financeiro_Formas_Recebimento_Pagamento_v2 With {
                .Ordem_Caixa = Ordem_Caixa, .Ordem_Filial = Ordem_Filial, .Data = Data, .Valor_Total = Valor, .Ordem_Usuario_Caixa = Usuario,
                .Pagar_Receber = Codigo(If(Sinal(Acao) > 0, Pagar_Receber.Receber, Pagar_Receber.Pagar))}
            Atribuir_Valor(Registro, Valor)
            Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().Add(Registro)
            Contexto.SaveChanges()
            Dim Efetivada = Codigo(Situacao_Conta.Efetivada)
            For Each Conta In Contas
                Conta.Situacao = Efetivada
                Conta.Tela_Origem = Codigo(Tela_De_Origem.Caixa_Movimentacao)
                Conta.Ordem_Filial = Ordem_Filial
                Conta.Ordem_Caixa = Ordem_Caixa
                Conta.Data_Emissao = If(Conta.Data_Emissao, Data.Date)
                Conta.Data_Vencimento = If(Conta.Data_Vencimento, Data.Date)
                Conta.Data_Pagamento = Data.Date
                Conta.Valor_Pago = Conta.Valor_Total
                Conta.Valor_Total_Cobrado = Conta.Valor_Total
                Conta.Ordem_Formas_Recebimento_Pagamento = Registro.Ordem
                If String.IsNullOrWhiteSpace(Conta.Descricao) Then Conta.Descricao = Descricao
                Contexto.Set(Of Financeiro_Contas)().Add(Conta)
            Next
            Gravar_Adicional(Contexto, Ordem_Filial, Data, Descricao)
        End Sub

        ''' <summary>What a tab writes besides the register's record (the money tab: the bank entry).</summary>
        Protected Overridable Sub Gravar_Adicional(Contexto As S9DbContext, Ordem_Filial As Integer, Data As Date, Descricao As String)
        End Sub
    End Class

    ''' <summary>The money tab: money taken out may go to a bank account (Controlador_Lancamento_Bancario.Detalhe_Conta) and money put in may come from one.</summary>
    Public Class Controlador_Aba_Dinheiro
        Inherits Controlador_Aba_Especie

        Public ReadOnly Property Controlador_Lancamento_Bancario As New Classe_Financeiro_Contas_Bancarias_Lancamentos_V2

        Protected Overrides Sub Atribuir_Valor(Registro As Financeiro_Formas_Recebimento_Pagamento_v2, Valor As Decimal)
            Registro.Dinheiro_Valor = Valor
        End Sub

        Protected Overrides Sub Atribuir_Valor(Transferencia As Caixas_Sangria, Valor As Decimal)
            Transferencia.Valor_Dinheiro = Valor
        End Sub

        ''' <summary>The bank entry of the money: a deposit (credit) of what left the register, a withdrawal (debit) of what came in.</summary>
        Protected Overrides Sub Gravar_Adicional(Contexto As S9DbContext, Ordem_Filial As Integer, Data As Date, Descricao As String)
            Dim Conta = Ordem_De(Controlador_Lancamento_Bancario.Detalhe_Conta)
            If Conta = 0 Then Exit Sub
            Contexto.Set(Of Financeiro_Contas_Bancarias_Lancamentos)().Add(New Financeiro_Contas_Bancarias_Lancamentos With {
                .Ordem_Conta_Bancaria = Conta, .Ordem_Filial = Ordem_Filial, .Data_Emissao = Data.Date, .Data_Gravacao = Data, .Valor = Valor,
                .Descricao = If(String.IsNullOrWhiteSpace(Descricao), "Movimentação do caixa", Descricao),
                .Credito_Debito = Codigo(If(Sinal(Acao) < 0, Credito_Debito.Credito, Credito_Debito.Debito)), .Tela_Origem = Codigo(Tela_De_Origem.Caixa_Movimentacao)})
        End Sub

        Public Overrides Sub Limpar_Valores()
            Controlador_Lancamento_Bancario.Detalhe_Conta.Valor_Salvar = Nothing
            MyBase.Limpar_Valores()
        End Sub
    End Class

    ''' <summary>The voucher tab.</summary>
    Public Class Controlador_Aba_Vale
        Inherits Controlador_Aba_Especie

        Protected Overrides Sub Atribuir_Valor(Registro As Financeiro_Formas_Recebimento_Pagamento_v2, Valor As Decimal)
            Registro.Vale_Valor = Valor
        End Sub

        Protected Overrides Sub Atribuir_Valor(Transferencia As Caixas_Sangria, Valor As Decimal)
            Transferencia.Valor_Vales = Valor
        End Sub
    End Class

#End Region

#Region "Cheques e cartões"

    ''' <summary>
    ''' Cheques or card slips added to the register (the installments typed, Lista_Formas_Contas, become open
    ''' receivables of the register, listed afterwards in Controlador_Financeiro_Conta) and those taken from it
    ''' (Parcelas_Remover: to the register Detalhe_Caixa, else out of any register).
    ''' </summary>
    Public MustInherit Class Controlador_Aba_Contas
        Inherits Controlador_Aba

        Private _Parcelas_Remover As New ObservableCollection(Of IFinanceiro_Contas)
        Private _Parcelas_Remover_Detalhes As New ObservableCollection(Of IFinanceiro_Contas)

        ''' <summary>The accounts the last confirmation added to the register.</summary>
        Public ReadOnly Property Controlador_Financeiro_Conta As New Classe_Financeiro_Contas_v2(Pagar_Receber.Receber, Tela_De_Origem.Caixa_Movimentacao)

        Public Sub New()
            Controlador_Financeiro_Conta.Inicia_Lista_Nao_Editavel(Of Financeiro_Contas)()
        End Sub

        ''' <summary>The installments typed to be added.</summary>
        Protected MustOverride ReadOnly Property Formas_Adicionar As ObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)
        ''' <summary>The kind of account of what the tab adds.</summary>
        Protected MustOverride ReadOnly Property Tipo_Conta As Tipos_Conta

        Public Property Parcelas_Remover As ObservableCollection(Of IFinanceiro_Contas)
            Get
                Return _Parcelas_Remover
            End Get
            Set(value As ObservableCollection(Of IFinanceiro_Contas))
                _Parcelas_Remover = If(value, New ObservableCollection(Of IFinanceiro_Contas))
                Envia_Propriedade_Alterada("Parcelas_Remover")
                Envia_Propriedade_Alterada("Valor_Remover")
                Envia_Propriedade_Alterada("Valor_Retirar")
            End Set
        End Property

        ''' <summary>The same accounts as the search screen shows them again.</summary>
        Public Property Parcelas_Remover_Detalhes As ObservableCollection(Of IFinanceiro_Contas)
            Get
                Return _Parcelas_Remover_Detalhes
            End Get
            Set(value As ObservableCollection(Of IFinanceiro_Contas))
                _Parcelas_Remover_Detalhes = If(value, New ObservableCollection(Of IFinanceiro_Contas))
                Envia_Propriedade_Alterada("Parcelas_Remover_Detalhes")
            End Set
        End Property

        Public ReadOnly Property Valor_Adicionar As Decimal
            Get
                Return If(Formas_Adicionar Is Nothing, 0D, Formas_Adicionar.Sum(Function(F) F.Valor))
            End Get
        End Property

        Public ReadOnly Property Valor_Remover As Decimal
            Get
                Return Parcelas_Remover.Sum(Function(P) P.Valor_Total)
            End Get
        End Property

        Public ReadOnly Property Valor_Retirar As Decimal
            Get
                Return Valor_Remover
            End Get
        End Property

        Public Overrides Sub Limpar_Valores()
            Formas_Adicionar.Clear()
            Parcelas_Remover = Nothing
            Parcelas_Remover_Detalhes = Nothing
            MyBase.Limpar_Valores()
        End Sub

        ''' <summary>The bank account the accounts taken go to (0: none).</summary>
        Protected Overridable ReadOnly Property Conta_Destino As Integer
            Get
                Return 0
            End Get
        End Property

        Friend Overrides Sub Gravar(Contexto As S9DbContext, Ordem_Filial As Integer, Ordem_Caixa As Integer, Usuario As Integer, Data As Date, Descricao As String)
            Dim Adicionadas As New List(Of Financeiro_Contas)
            For Each Forma In Formas_Adicionar
                Dim Administradora = Forma.Ordem_Administradora_Cartao
                Adicionadas.Add(New Financeiro_Contas With {
                    .Pagar_Receber = Codigo(If(Tipo_Conta = Tipos_Conta.Cart_o_de_Conv_nio, Pagar_Receber.Pagar, Pagar_Receber.Receber)), .Tipo = If(String.IsNullOrEmpty(Forma.Tipo), Codigo(Tipo_Conta), Forma.Tipo),
                    .Situacao = Codigo(Situacao_Conta.Em_Aberto), .Descricao = Descricao, .Ordem_Cli_For = Forma.Ordem_Cli_For, .Ordem_Filial = Ordem_Filial,
                    .Ordem_Caixa = Ordem_Caixa, .Data_Emissao = Data.Date, .Data_Vencimento = If(Forma.Data_Vencimento, Data.Date), .Valor_Base = Forma.Valor,
                    .Valor_Total = Forma.Valor, .Valor_Taxa = Forma.Valor_Taxa, .Cheque_Numero = Forma.Cheque_Numero, .Cheque_Chave_Unica = Forma.Cheque_Chave_Unica,
                    .Ordem_Banco = Forma.Ordem_Banco, .Cartao_Numero = Forma.Cartao_Numero, .Ordem_Administradora_Cartao = Forma.Ordem_Administradora_Cartao,
                    .Codigo_Administradoras_Cartao = Contexto.Set(Of Administradoras_Cartao)().Where(Function(A) A.Ordem = Administradora).Select(Function(A) A.Codigo).FirstOrDefault(),
                    .Ordem_Conta_Bancaria = Forma.Ordem_Conta_Bancaria, .Tela_Origem = Codigo(Tela_De_Origem.Caixa_Movimentacao)})
            Next
            Contexto.Set(Of Financeiro_Contas)().AddRange(Adicionadas)
            Dim Ordens = Parcelas_Remover.Select(Function(P) P.Ordem).ToList()
            For Each Conta In Contexto.Set(Of Financeiro_Contas)().Where(Function(C) Ordens.Contains(C.Ordem)).ToList()
                Conta.Ordem_Caixa = Caixa_Destino
                If Conta_Destino <> 0 Then Depositar(Contexto, Conta, Conta_Destino, Ordem_Filial, Data, Descricao)
            Next
            Controlador_Financeiro_Conta.Inicia_Lista_Nao_Editavel(Adicionadas)
        End Sub

        ''' <summary>
        ''' A cheque deposited in the bank account Ordem_Conta_Bancaria: its bank entry, the credit of its value with its
        ''' number as the document and the cheque's, is written in Contexto, and the cheque becomes deposited (Depositada)
        ''' in that account with that entry (Ordem_Lancamento_Bancario), as the return of deposited cheques and the consolidation read it.
        ''' </summary>
        Public Shared Sub Depositar(Contexto As S9DbContext, Cheque As Financeiro_Contas, Ordem_Conta_Bancaria As Integer, Ordem_Filial As Integer, Data As Date, Descricao As String)
            Dim Lancamento As New Financeiro_Contas_Bancarias_Lancamentos With {
                .Ordem_Conta_Bancaria = Ordem_Conta_Bancaria, .Ordem_Filial = Ordem_Filial, .Ordem_Cli_For = Cheque.Ordem_Cli_For, .Data_Emissao = Data.Date,
                .Data_Gravacao = Data, .Numero_Documento = Cheque.Cheque_Numero, .Cheque_Numero = Cheque.Cheque_Numero, .Descricao = If(String.IsNullOrWhiteSpace(Descricao), "Depósito de cheque", Descricao),
                .Valor = Cheque.Valor_Total, .Credito_Debito = Codigo(Credito_Debito.Credito), .Tela_Origem = Codigo(Tela_De_Origem.Caixa_Movimentacao)}
            Contexto.Set(Of Financeiro_Contas_Bancarias_Lancamentos)().Add(Lancamento)
            Contexto.SaveChanges()
            Cheque.Ordem_Conta_Bancaria = Ordem_Conta_Bancaria
            Cheque.Ordem_Lancamento_Bancario = Lancamento.Ordem
            Cheque.Situacao = Codigo(Situacao_Conta.Depositada)
        End Sub
    End Class

    ''' <summary>A cheque tab: the cheques taken may be deposited in a bank account (Detalhe_Conta_Bancaria; Depositar).</summary>
    Public MustInherit Class Controlador_Aba_Cheques
        Inherits Controlador_Aba_Contas

        Public ReadOnly Property Controlador_Recebimento_Pagamento_Cheque As New Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2(Pagar_Receber.Receber)
        Public ReadOnly Property Detalhe_Conta_Bancaria As New Detalhes_Sub_Tabela(Of Contas_Bancarias, Financeiro_Contas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

        Protected Overrides ReadOnly Property Formas_Adicionar As ObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)
            Get
                Return Controlador_Recebimento_Pagamento_Cheque.Lista_Formas_Contas
            End Get
        End Property

        Protected Overrides ReadOnly Property Conta_Destino As Integer
            Get
                Return Ordem_De(Detalhe_Conta_Bancaria)
            End Get
        End Property

        Public Overrides Sub Limpar_Valores()
            Detalhe_Conta_Bancaria.Valor_Salvar = Nothing
            MyBase.Limpar_Valores()
        End Sub
    End Class

    Public Class Controlador_Aba_Cheque
        Inherits Controlador_Aba_Cheques

        Protected Overrides ReadOnly Property Tipo_Conta As Tipos_Conta
            Get
                Return Tipos_Conta.Cheque_A_Vista
            End Get
        End Property
    End Class

    Public Class Controlador_Aba_Cheque_Pre
        Inherits Controlador_Aba_Cheques

        Protected Overrides ReadOnly Property Tipo_Conta As Tipos_Conta
            Get
                Return Tipos_Conta.Cheque_Pre
            End Get
        End Property
    End Class

    ''' <summary>A card tab.</summary>
    Public MustInherit Class Controlador_Aba_Cartoes
        Inherits Controlador_Aba_Contas

        Public ReadOnly Property Controlador_Recebimento_Pagamento_Cartao As New Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2(Pagar_Receber.Receber)

        Protected Overrides ReadOnly Property Formas_Adicionar As ObservableCollection(Of Financeiro_Formas_Recebimento_Pagamento_Contas_v2)
            Get
                Return Controlador_Recebimento_Pagamento_Cartao.Lista_Formas_Contas
            End Get
        End Property
    End Class

    Public Class Controlador_Aba_Cartao_Debito
        Inherits Controlador_Aba_Cartoes

        Protected Overrides ReadOnly Property Tipo_Conta As Tipos_Conta
            Get
                Return Tipos_Conta.Cart_o_de_D_bito
            End Get
        End Property
    End Class

    Public Class Controlador_Aba_Cartao_Credito
        Inherits Controlador_Aba_Cartoes

        Protected Overrides ReadOnly Property Tipo_Conta As Tipos_Conta
            Get
                Return Tipos_Conta.Cart_o_de_Cr_dito
            End Get
        End Property
    End Class

    Public Class Controlador_Aba_Cartao_Convenio
        Inherits Controlador_Aba_Cartoes

        Protected Overrides ReadOnly Property Tipo_Conta As Tipos_Conta
            Get
                Return Tipos_Conta.Cart_o_de_Conv_nio
            End Get
        End Property
    End Class

#End Region

End Class

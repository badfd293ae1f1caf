Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The movement of a cash register: the register of the branch (Detalhe_Filial, Detalhe_Caixa; the
''' employee's default one, which he may change only when allowed), what each tab puts in or takes out
''' (Controlador_Aba_*, Classe_Caixa_Movimento_v2), and the installments held by the register, which the movement
''' may take out of it (Zerar_Aba_Parcelamento); Efetivar_Movimentacao writes it all at once. Fechar_Dia closes the day of a register: everything it holds (money,
''' vouchers, card slips and cheques still open) moves to the register its day's closing goes to
''' (Caixas.Ordem_Caixa_Fechamento), written as a transfer between the registers.
''' </summary>
Public Class Classe_Movimento_Caixa_v2
    Inherits BindableBase

    ''' <summary>The installments (bills, booklets and store credit) still open in the register.</summary>
    Public Class Saldo_Parcelado
        Public Property Parcelamento_Boleto As Decimal
        Public Property Parcelamento_Carne As Decimal
        Public Property Parcelamento_Carteira As Decimal
    End Class

    Private _Descricao As String = ""
    Private _Data_Atual As String = ""
    Private _Zerar_Aba_Parcelamento As Boolean
    Private _Saldo_em_Caixa_Parcelado As New Saldo_Parcelado
    Private _Permissoes As Permissoes_Movimento_Caixa

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, Financeiro_Formas_Recebimento_Pagamento_v2)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Caixa As New Detalhes_Sub_Tabela(Of Caixas, Financeiro_Formas_Recebimento_Pagamento_v2)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Controlador_Aba_Dinheiro As New Classe_Caixa_Movimento_v2.Controlador_Aba_Dinheiro
    Public ReadOnly Property Controlador_Aba_Vale As New Classe_Caixa_Movimento_v2.Controlador_Aba_Vale
    Public ReadOnly Property Controlador_Aba_Cheque As New Classe_Caixa_Movimento_v2.Controlador_Aba_Cheque
    Public ReadOnly Property Controlador_Aba_Cheque_Pre As New Classe_Caixa_Movimento_v2.Controlador_Aba_Cheque_Pre
    Public ReadOnly Property Controlador_Aba_Cartao_Debito As New Classe_Caixa_Movimento_v2.Controlador_Aba_Cartao_Debito
    Public ReadOnly Property Controlador_Aba_Cartao_Credito As New Classe_Caixa_Movimento_v2.Controlador_Aba_Cartao_Credito
    Public ReadOnly Property Controlador_Aba_Cartao_Convenio As New Classe_Caixa_Movimento_v2.Controlador_Aba_Cartao_Convenio

    ''' <summary>Whether the employee may move another register than his default one of the branch.</summary>
    Public Property Permite_Alterar_Caixa As Boolean = True

    ''' <summary>
    ''' Starts on the current branch and the employee's default register there (the register open on this
    ''' computer when he has none).
    ''' </summary>
    Public Sub New()
        AddHandler Detalhe_Caixa.Valor_SalvarChanged, AddressOf Atualizar_Saldo_Parcelado
        If Ambiente.Filial_Atual.Instancia Is Nothing OrElse String.IsNullOrWhiteSpace(Ambiente.Banco_Dados.Conexao_Shop9) Then Exit Sub
        Dim Filial = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
        Detalhe_Filial.Valor_Salvar = Filial
        Dim Padrao As New Classe_Funcionarios_Caixas_Padrao
        Padrao.Acha1(Usuario, Filial)
        Permite_Alterar_Caixa = Padrao.Linha.Permite_Alterar OrElse Padrao.Linha.Ordem_Caixa = 0
        Dim Caixa = If(Padrao.Linha.Ordem_Caixa <> 0, Padrao.Linha.Ordem_Caixa, Ambiente.Caixa_Atual.Ordem)
        If Caixa <> 0 Then Detalhe_Caixa.Valor_Salvar = Caixa
    End Sub

    Private Shared ReadOnly Property Usuario As Integer
        Get
            Return If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem))
        End Get
    End Property

    Private Shared Function Ordem_De(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>What the employee logged in may put in or take out (read on first use).</summary>
    Public ReadOnly Property Permissoes As Permissoes_Movimento_Caixa
        Get
            If _Permissoes Is Nothing Then _Permissoes = New Permissoes_Movimento_Caixa(Usuario)
            Return _Permissoes
        End Get
    End Property

    ''' <summary>What the movement is (written on the accounts it makes and in the log).</summary>
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    ''' <summary>Today as the screen shows it.</summary>
    Public Property Data_Atual As String
        Get
            Return _Data_Atual
        End Get
        Set(value As String)
            SetProperty(_Data_Atual, value)
        End Set
    End Property

    ''' <summary>The installments open in the register are taken out of it by the movement.</summary>
    Public Property Zerar_Aba_Parcelamento As Boolean
        Get
            Return _Zerar_Aba_Parcelamento
        End Get
        Set(value As Boolean)
            SetProperty(_Zerar_Aba_Parcelamento, value)
        End Set
    End Property

    Public Property Saldo_em_Caixa_Parcelado As Saldo_Parcelado
        Get
            Return _Saldo_em_Caixa_Parcelado
        End Get
        Set(value As Saldo_Parcelado)
            SetProperty(_Saldo_em_Caixa_Parcelado, value)
        End Set
    End Property

    ''' <summary>The date and time of the database server (this computer's without a database).</summary>
    Public Function MSSQL_GetDate() As Date
        Return Ambiente.Data_Servidor
    End Function

    Private Shared ReadOnly Tipos_Parcelamento As String() = {Tipos_Conta.Boleto, Tipos_Conta.Carne, Tipos_Conta.Carnê, Tipos_Conta.Carteira}.
        Select(Function(T) Classe_Financeiro_Contas_Filtros_v2.Codigo(T)).ToArray()

    Private Function Parcelas_Do_Caixa(Contexto As S9DbContext) As IQueryable(Of Financeiro_Contas)
        Dim Caixa = Ordem_De(Detalhe_Caixa)
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Tipos = Tipos_Parcelamento
        Return Contexto.Set(Of Financeiro_Contas)().Where(Function(C) C.Ordem_Caixa = Caixa AndAlso C.Pagar_Receber = Receber AndAlso C.Situacao = Aberto AndAlso Tipos.Contains(C.Tipo))
    End Function

    ''' <summary>Reads the installments open in the register chosen (Saldo_em_Caixa_Parcelado).</summary>
    Public Sub Atualizar_Saldo_Parcelado()
        Dim Saldo As New Saldo_Parcelado
        If Ordem_De(Detalhe_Caixa) <> 0 AndAlso Not String.IsNullOrWhiteSpace(Ambiente.Banco_Dados.Conexao_Shop9) Then
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Parcelas = Parcelas_Do_Caixa(Contexto).Select(Function(C) New With {C.Tipo, C.Valor_Total, C.Valor_Pago}).ToList()
                Dim Total = Function(Tipos As Tipos_Conta()) Parcelas.Where(Function(P) Tipos.Select(Function(T) Classe_Financeiro_Contas_Filtros_v2.Codigo(T)).Contains(P.Tipo)).Sum(Function(P) P.Valor_Total - P.Valor_Pago)
                Saldo.Parcelamento_Boleto = Total({Tipos_Conta.Boleto})
                Saldo.Parcelamento_Carne = Total({Tipos_Conta.Carne, Tipos_Conta.Carnê})
                Saldo.Parcelamento_Carteira = Total({Tipos_Conta.Carteira})
            End Using
        End If
        Saldo_em_Caixa_Parcelado = Saldo
    End Sub

    Private ReadOnly Property Abas As Classe_Caixa_Movimento_v2.Controlador_Aba()
        Get
            Return {Controlador_Aba_Dinheiro, Controlador_Aba_Vale, Controlador_Aba_Cheque, Controlador_Aba_Cheque_Pre,
                    Controlador_Aba_Cartao_Debito, Controlador_Aba_Cartao_Credito, Controlador_Aba_Cartao_Convenio}
        End Get
    End Property

    ''' <summary>What the cheques and cards added put in the register (the screen's total added).</summary>
    Public ReadOnly Property Valor_Total_Adicionado As Decimal
        Get
            Return Abas.OfType(Of Classe_Caixa_Movimento_v2.Controlador_Aba_Contas)().Sum(Function(A) A.Valor_Adicionar)
        End Get
    End Property

    ''' <summary>What the cheques and cards taken out take from the register (the screen's total withdrawn).</summary>
    Public ReadOnly Property Valor_Total_Retirado As Decimal
        Get
            Return Abas.OfType(Of Classe_Caixa_Movimento_v2.Controlador_Aba_Contas)().Sum(Function(A) A.Valor_Remover)
        End Get
    End Property

    ''' <summary>Empties every tab and the description, for a new movement.</summary>
    Public Sub Limpar_Valores()
        For Each Aba In Abas
            Aba.Limpar_Valores()
        Next
        Descricao = ""
        Zerar_Aba_Parcelamento = False
        Atualizar_Saldo_Parcelado()
        Envia_Propriedade_Alterada("")
    End Sub

    ''' <summary>
    ''' Checks the movement: a register of the branch (Campo_Obrigatorio_Branco, fields Filial and Caixa) and each
    ''' tab (Validar).
    ''' </summary>
    Public Sub Validar()
        If Ordem_De(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial")
        If Ordem_De(Detalhe_Caixa) = 0 Then Throw New Campo_Obrigatorio_Branco("Caixa")
        For Each Aba In Abas
            Aba.Validar(Ordem_De(Detalhe_Caixa))
        Next
    End Sub

    ''' <summary>
    ''' Writes the movement of every tab (and takes the installments out of the register when asked), all or
    ''' nothing; False when it is not valid or could not be written.
    ''' </summary>
    Public Function Efetivar_Movimentacao() As Task(Of Boolean)
        Return Task.Run(
            Function()
                Try
                    Validar()
                    Dim Filial = Ordem_De(Detalhe_Filial)
                    Dim Caixa = Ordem_De(Detalhe_Caixa)
                    Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                        Using Transacao = Contexto.Database.BeginTransaction()
                            Dim Data = Contexto.MSSQL_GetDate()
                            For Each Aba In Abas
                                Aba.Gravar(Contexto, Filial, Caixa, Usuario, Data, Descricao)
                            Next
                            If Zerar_Aba_Parcelamento Then
                                For Each Parcela In Parcelas_Do_Caixa(Contexto).ToList()
                                    Parcela.Ordem_Caixa = 0
                                Next
                            End If
                            Contexto.SaveChanges()
                            Transacao.Commit()
                        End Using
                    End Using
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            End Function)
    End Function

    ''' <summary>
    ''' Closes the day of the register Ordem_Caixa of the branch Ordem_Filial. Raises Campo_Incorreto when the
    ''' register is not found or is of another branch, and when it has no closing register (or is its own).
    ''' </summary>
    Public Sub Fechar_Dia(Ordem_Filial As Integer, Ordem_Caixa As Integer)
        Dim Fechamento As New Classe_Sangria_Caixa_v2(Ordem_Caixa)
        Dim Caixa = Fechamento.Controlador_Caixa.Linha
        If Caixa Is Nothing OrElse Caixa.Ordem <> Ordem_Caixa Then Throw New Campo_Incorreto("Caixa", "Caixa não encontrado.")
        If Caixa.Ordem_Filial <> 0 AndAlso Caixa.Ordem_Filial <> Ordem_Filial Then Throw New Campo_Incorreto("Caixa", "O caixa " & Caixa.Codigo & " é de outra filial.")
        Dim Destino = Caixa.Ordem_Caixa_Fechamento
        If Destino = 0 OrElse Destino = Ordem_Caixa Then
            Throw New Campo_Incorreto("Caixa de Fechamento", "O caixa " & Caixa.Codigo & " não tem caixa de fechamento configurado.")
        End If
        Fechamento.Valor_Retirar = Fechamento.Valor_Disponivel
        Fechamento.Retirar_Cartoes = True
        Fechamento.Retirar_Cheques = True
        Fechamento.Retirar_Vales = True
        Fechamento.Transferir(Destino, If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem)))
    End Sub

End Class

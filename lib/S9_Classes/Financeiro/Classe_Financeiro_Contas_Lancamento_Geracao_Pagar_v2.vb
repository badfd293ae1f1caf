Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Generation of a supplier's payable installments (screen Tela_Geracao_Contas_Pagar_v2). Gerar_Parcelas adds
''' to Lista the installments of the branch, supplier, plan of accounts (level 3) and cost center chosen: Valor is the
''' whole value split over Qtde_Parcelas (Tipo_Valor 0, the cents left in the last one) or the value of each one
''' (Tipo_Valor 1); the first is due on Vencimento_Inicial and the others each month on the day Dia_Prox_Venc (0: the
''' first one's day; Tipo_Vencimento 0) or every Dia_Prox_Venc days (Tipo_Vencimento 1). Gravar_Lista writes Lista as open
''' payable accounts of one group (Ordem_Pai: the first one). A step refused says why in Mensagem.
''' </summary>
Public Class Classe_Financeiro_Contas_Lancamento_Geracao_Pagar_v2
    Inherits BindableBase

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Plano_Contas3 As New Detalhes_Sub_Tabela(Of Plano_Contas3)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Centro_De_Custo As New Detalhes_Sub_Tabela(Of Centro_Custo)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Lista As New ObservableCollection(Of Financeiro_Contas)
    Public ReadOnly Property Gerar_Parcelas As Comando

    Private _Descricao As String = ""
    Private _Nota As String = ""
    Private _Tipo_Valor As Integer
    Private _Valor As Decimal
    Private _Conta_Prevista As Boolean
    Private _Qtde_Parcelas As Integer = 1
    Private _Tipo_Vencimento As Integer
    Private _Dia_Prox_Venc As Integer
    Private _Data_Emissao As Date? = Date.Today
    Private _Vencimento_Inicial As Date? = Date.Today
    Private _Mensagem As String = ""

    Public Sub New()
        Gerar_Parcelas = New Comando(AddressOf Gerar)
        AddHandler Lista.CollectionChanged, Sub()
                                                Envia_Propriedade_Alterada(NameOf(Qtde_Total))
                                                Envia_Propriedade_Alterada(NameOf(Valor_Total))
                                            End Sub
    End Sub

    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    ''' <summary>The number of the supplier's invoice the installments pay.</summary>
    Public Property Nota As String
        Get
            Return _Nota
        End Get
        Set(value As String)
            SetProperty(_Nota, value)
        End Set
    End Property

    ''' <summary>0: Valor is the whole value; 1: Valor is the value of each installment.</summary>
    Public Property Tipo_Valor As Integer
        Get
            Return _Tipo_Valor
        End Get
        Set(value As Integer)
            SetProperty(_Tipo_Valor, value)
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

    Public Property Conta_Prevista As Boolean
        Get
            Return _Conta_Prevista
        End Get
        Set(value As Boolean)
            SetProperty(_Conta_Prevista, value)
        End Set
    End Property

    Public Property Qtde_Parcelas As Integer
        Get
            Return _Qtde_Parcelas
        End Get
        Set(value As Integer)
            SetProperty(_Qtde_Parcelas, value)
        End Set
    End Property

    ''' <summary>0: monthly, on the day Dia_Prox_Venc; 1: every Dia_Prox_Venc days.</summary>
    Public Property Tipo_Vencimento As Integer
        Get
            Return _Tipo_Vencimento
        End Get
        Set(value As Integer)
            SetProperty(_Tipo_Vencimento, value)
        End Set
    End Property

    Public Property Dia_Prox_Venc As Integer
        Get
            Return _Dia_Prox_Venc
        End Get
        Set(value As Integer)
            SetProperty(_Dia_Prox_Venc, value)
        End Set
    End Property

    Public Property Data_Emissao As Date?
        Get
            Return _Data_Emissao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Emissao, value)
        End Set
    End Property

    Public Property Vencimento_Inicial As Date?
        Get
            Return _Vencimento_Inicial
        End Get
        Set(value As Date?)
            SetProperty(_Vencimento_Inicial, value)
        End Set
    End Property

    ''' <summary>Why the last step was refused, or what it did.</summary>
    Public Property Mensagem As String
        Get
            Return _Mensagem
        End Get
        Set(value As String)
            SetProperty(_Mensagem, value)
        End Set
    End Property

    Public ReadOnly Property Qtde_Total As Integer
        Get
            Return Lista.Count
        End Get
    End Property

    Public ReadOnly Property Valor_Total As Decimal
        Get
            Return Lista.Sum(Function(C) C.Valor_Total)
        End Get
    End Property

    Private Shared Function Ordem_De(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>The values of Qtde installments of Valor (whole value or each one's), the cents left in the last one.</summary>
    Public Shared Function Valores_Parcelas(Valor As Decimal, Qtde As Integer, Valor_Por_Parcela As Boolean) As List(Of Decimal)
        If Valor_Por_Parcela Then Return Enumerable.Repeat(Valor, Qtde).ToList()
        Dim Parte = Math.Floor(Valor / Qtde * 100D) / 100D
        Dim Valores = Enumerable.Repeat(Parte, Qtde).ToList()
        Valores(Qtde - 1) = Valor - Parte * (Qtde - 1)
        Return Valores
    End Function

    ''' <summary>
    ''' The due dates of Qtde installments from Primeiro: monthly on the day Dia (0: Primeiro's day; a shorter month
    ''' takes its last day), or every Dia days when Por_Intervalo.
    ''' </summary>
    Public Shared Function Vencimentos(Primeiro As Date, Qtde As Integer, Por_Intervalo As Boolean, Dia As Integer) As List(Of Date)
        Dim Datas As New List(Of Date)
        For I = 0 To Qtde - 1
            If Por_Intervalo Then
                Datas.Add(Primeiro.AddDays(CDbl(I) * Dia))
            ElseIf I = 0 Then
                Datas.Add(Primeiro)
            Else
                Dim Mes = Primeiro.AddMonths(I)
                Dim Dia_Mes = If(Dia <= 0, Primeiro.Day, Dia)
                Datas.Add(New Date(Mes.Year, Mes.Month, Math.Min(Dia_Mes, Date.DaysInMonth(Mes.Year, Mes.Month))))
            End If
        Next
        Return Datas
    End Function

    Private Function Recusar(Motivo As String) As Boolean
        Mensagem = Motivo
        Return False
    End Function

    Private Function Validar() As Boolean
        If Ordem_De(Detalhe_Filial) = 0 Then Return Recusar("Informe a filial.")
        If Ordem_De(Detalhe_Cli_For) = 0 Then Return Recusar("Informe o fornecedor.")
        If Ordem_De(Detalhe_Plano_Contas3) = 0 Then Return Recusar("Informe o plano de contas.")
        If Valor <= 0 Then Return Recusar("Informe o valor das parcelas.")
        If Qtde_Parcelas < 1 Then Return Recusar("Informe a quantidade de parcelas.")
        If Tipo_Vencimento = 1 AndAlso Dia_Prox_Venc < 1 Then Return Recusar("Informe de quantos em quantos dias vencem as parcelas.")
        If Tipo_Vencimento = 0 AndAlso (Dia_Prox_Venc < 0 OrElse Dia_Prox_Venc > 31) Then Return Recusar("O dia dos próximos vencimentos deve estar entre 1 e 31.")
        If Not Data_Emissao.HasValue Then Return Recusar("Informe a data de emissão.")
        If Not Vencimento_Inicial.HasValue Then Return Recusar("Informe o vencimento da primeira parcela.")
        Return True
    End Function

    ''' <summary>Adds to Lista the installments of the values typed.</summary>
    Private Sub Gerar()
        If Not Validar() Then Exit Sub
        Dim Valores = Valores_Parcelas(Valor, Qtde_Parcelas, Tipo_Valor = 1)
        Dim Datas = Vencimentos(Vencimento_Inicial.Value, Qtde_Parcelas, Tipo_Vencimento = 1, Dia_Prox_Venc)
        Dim Texto = If(Descricao, "").Trim() & If(String.IsNullOrWhiteSpace(Nota), "", " NF " & Nota.Trim())
        For I = 0 To Qtde_Parcelas - 1
            Lista.Add(New Financeiro_Contas With {
                .Pagar_Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Pagar),
                .Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto),
                .Tipo = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Carteira),
                .Tela_Origem = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tela_De_Origem.Conta_De_Fornecedor),
                .Ordem_Filial = Ordem_De(Detalhe_Filial), .Ordem_Cli_For = Ordem_De(Detalhe_Cli_For),
                .Ordem_Plano_Contas3 = Ordem_De(Detalhe_Plano_Contas3), .Ordem_Centro_Custo = Ordem_De(Detalhe_Centro_De_Custo),
                .Conta_Prevista = Conta_Prevista, .Data_Emissao = Data_Emissao, .Data_Vencimento = Datas(I),
                .Descricao = (Texto & " " & (I + 1) & "/" & Qtde_Parcelas).Trim(),
                .Valor_Base = Valores(I), .Valor_Total = Valores(I)})
        Next
        Mensagem = ""
    End Sub

    ''' <summary>Writes the installments of Lista as one group of open payables and clears the list; False when nothing was written.</summary>
    Public Function Gravar_Lista() As Boolean
        If Lista.Count = 0 Then Return Recusar("Gere as parcelas antes de gravar.")
        Try
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Using Transacao = Contexto.Database.BeginTransaction()
                    Dim Contas = Contexto.Set(Of Financeiro_Contas)()
                    For Each Conta In Lista
                        Contas.Add(Conta)
                    Next
                    Contexto.SaveChanges()
                    Dim Pai = Lista(0).Ordem
                    For Each Conta In Lista
                        Conta.Ordem_Pai = Pai
                    Next
                    Contexto.SaveChanges()
                    Transacao.Commit()
                End Using
            End Using
        Catch ex As Exception
            Return Recusar(ex.Message)
        End Try
        Mensagem = Lista.Count & " parcela(s) gravada(s)."
        Lista.Clear()
        Return True
    End Function

    Public Sub Remove_Itens_Lista(Itens As IEnumerable(Of Financeiro_Contas))
        For Each Conta In Itens.ToList()
            Lista.Remove(Conta)
        Next
    End Sub

    ''' <summary>Clears what was typed and the installments generated.</summary>
    Public Sub Limpa_Campos()
        Detalhe_Filial.Inicializar()
        Detalhe_Cli_For.Inicializar()
        Detalhe_Plano_Contas3.Inicializar()
        Detalhe_Centro_De_Custo.Inicializar()
        Descricao = ""
        Nota = ""
        Tipo_Valor = 0
        Valor = 0
        Conta_Prevista = False
        Qtde_Parcelas = 1
        Tipo_Vencimento = 0
        Dia_Prox_Venc = 0
        Data_Emissao = Date.Today
        Vencimento_Inicial = Date.Today
        Mensagem = ""
        Lista.Clear()
    End Sub

End Class

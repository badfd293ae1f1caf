Imports System.Globalization
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>
''' The receipts (table Recibos): a new one is made from the accounts settled (Gerar_Recibo: the value paid and one
''' line per account) or typed by hand; its lines are shown eight at a time (Pagina_Atual, Avanca_Pagina,
''' Volta_Pagina) in Linha_Obs_1 to Linha_Obs_8. Tipo_Empresa_Fornecedor: the company receives from a customer
''' (False) or pays a supplier (True). The search (Filtro) lists the receipts issued for reprinting.
''' </summary>
Public Class Classe_Financeiro_Recibos
    Inherits S9Classe_Dados(Of Recibos)

    Public Const Linhas_Por_Pagina As Integer = 8

    Private _Linhas As New List(Of String)
    Private _Pagina_Atual As Integer = 1

    Public ReadOnly Property Tela_Origem As Tela_De_Origem
    Public ReadOnly Property Tipo_Empresa_Fornecedor As Boolean
    Public Property Permite_Alterar_Recebemos_De As Boolean
    Public ReadOnly Property Tela_Principal_Acoplavel As Boolean
    Public ReadOnly Property Editavel As Boolean
    Public ReadOnly Property Avulso As Boolean
    ''' <summary>The screen may not be left before the receipt is printed.</summary>
    Public Property Obriga_Imprimir As Boolean
    ''' <summary>The customer's accounts still open, for the balance line of Gerar_Recibo.</summary>
    Public Property Lista_Contas_Em_Aberto As List(Of Financeiro_Contas)
    Public ReadOnly Property Filtro As New Classe_Financeiro_Recibos_Filtro

    ''' <summary>Raised when a search finds no receipt.</summary>
    Public Event Pesquisa_Cancelada()

    Public Sub New(Tela_Origem As Tela_De_Origem, Empresa_Fornecedor As Boolean, Optional Permite_Alterar_Recebemos_De As Boolean = False,
                   Optional Tela_Principal_Acoplavel As Boolean = False, Optional Editavel As Boolean = False, Optional Avulso As Boolean = False,
                   Optional Obriga_Imprimir As Boolean = False)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.Tela_Origem = Tela_Origem
        Tipo_Empresa_Fornecedor = Empresa_Fornecedor
        Me.Permite_Alterar_Recebemos_De = Permite_Alterar_Recebemos_De
        Me.Tela_Principal_Acoplavel = Tela_Principal_Acoplavel
        Me.Editavel = Editavel
        Me.Avulso = Avulso
        Me.Obriga_Imprimir = Obriga_Imprimir
        AddHandler Pesquisa_Concluida, Sub(s, e) If e.Exception Is Nothing AndAlso e.Total_Registros = 0 Then RaiseEvent Pesquisa_Cancelada()
    End Sub

    Public ReadOnly Property Editavel_Inverso As Boolean
        Get
            Return Not Editavel
        End Get
    End Property

    ''' <summary>The fields may be typed in: an editable screen or a receipt not yet issued.</summary>
    Public ReadOnly Property Campos_Disponiveis As Boolean
        Get
            Return Editavel OrElse Linha Is Nothing OrElse Linha.Ordem = 0
        End Get
    End Property

    Public Overrides Property Linha As Recibos
        Get
            Return MyBase.Linha
        End Get
        Set(value As Recibos)
            MyBase.Linha = value
            _Linhas = If(value Is Nothing OrElse String.IsNullOrEmpty(value.Descricao), New List(Of String),
                         value.Descricao.Split({vbCrLf, vbLf}, StringSplitOptions.None).ToList())
            Mostrar_Pagina(1)
            Envia_Propriedade_Alterada("Campos_Disponiveis")
        End Set
    End Property

#Region "Páginas"
    Public ReadOnly Property Pagina_Atual As Integer
        Get
            Return _Pagina_Atual
        End Get
    End Property

    Public ReadOnly Property Total_Paginas As Integer
        Get
            Return Math.Max(1, CInt(Math.Ceiling(_Linhas.Count / Linhas_Por_Pagina)))
        End Get
    End Property

    ''' <summary>Every line of the receipt's text.</summary>
    Public ReadOnly Property Linhas_Recibo As IList(Of String)
        Get
            Return _Linhas.AsReadOnly()
        End Get
    End Property

    Private Sub Guardar_Pagina()
        If Linha Is Nothing Then Exit Sub
        Dim Inicio = (_Pagina_Atual - 1) * Linhas_Por_Pagina
        Dim Obs = Linhas_Da_Pagina(Linha)
        While _Linhas.Count < Inicio + Linhas_Por_Pagina
            _Linhas.Add("")
        End While
        For I = 0 To Linhas_Por_Pagina - 1
            _Linhas(Inicio + I) = If(Obs(I), "")
        Next
        While _Linhas.Count > 0 AndAlso _Linhas(_Linhas.Count - 1) = ""
            _Linhas.RemoveAt(_Linhas.Count - 1)
        End While
        Linha.Descricao = String.Join(vbCrLf, _Linhas)
    End Sub

    Private Shared Function Linhas_Da_Pagina(R As Recibos) As String()
        Return {R.Linha_Obs_1, R.Linha_Obs_2, R.Linha_Obs_3, R.Linha_Obs_4, R.Linha_Obs_5, R.Linha_Obs_6, R.Linha_Obs_7, R.Linha_Obs_8}
    End Function

    Private Sub Mostrar_Pagina(Pagina As Integer, Optional Ultima_Permitida As Integer = 0)
        _Pagina_Atual = Math.Max(1, Math.Min(Pagina, Math.Max(Ultima_Permitida, Total_Paginas)))
        If Linha IsNot Nothing Then
            Dim Inicio = (_Pagina_Atual - 1) * Linhas_Por_Pagina
            Dim Texto = Function(I As Integer) If(Inicio + I < _Linhas.Count, _Linhas(Inicio + I), "")
            Linha.Linha_Obs_1 = Texto(0) : Linha.Linha_Obs_2 = Texto(1) : Linha.Linha_Obs_3 = Texto(2) : Linha.Linha_Obs_4 = Texto(3)
            Linha.Linha_Obs_5 = Texto(4) : Linha.Linha_Obs_6 = Texto(5) : Linha.Linha_Obs_7 = Texto(6) : Linha.Linha_Obs_8 = Texto(7)
        End If
        Envia_Propriedade_Alterada("Pagina_Atual")
    End Sub

    ''' <summary>Shows the next page of lines (the last one with Ultima), keeping what was typed on this one.</summary>
    Public Sub Avanca_Pagina(Ultima As Boolean)
        Guardar_Pagina()
        ' While the receipt may be typed in, a blank page past the last one takes more lines.
        Dim Ultima_Permitida = Total_Paginas + If(Campos_Disponiveis, 1, 0)
        Mostrar_Pagina(If(Ultima, Total_Paginas, _Pagina_Atual + 1), Ultima_Permitida)
    End Sub

    ''' <summary>Shows the previous page of lines (the first one with Primeira), keeping what was typed on this one.</summary>
    Public Sub Volta_Pagina(Primeira As Boolean)
        Guardar_Pagina()
        Mostrar_Pagina(If(Primeira, 1, _Pagina_Atual - 1))
    End Sub
#End Region

#Region "Recibo"
    ''' <summary>Starts a blank receipt dated today.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Iniciar_Recibo(Linha)
    End Sub

    Private Sub Iniciar_Recibo(Recibo As Recibos)
        Recibo.Data_Recibo = Date.Today
        Recibo.Tela_Origem = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tela_Origem)
        If Ambiente.Filial_Atual.Instancia IsNot Nothing Then
            Recibo.Ordem_Filial = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
            Recibo.Cidade = CStr(If(Ambiente.Filial_Atual.Instancia.Cidade, ""))
        End If
        If Ambiente.Usuario_Atual.Instancia IsNot Nothing Then Recibo.Ordem_Funcionario = CInt(Ambiente.Usuario_Atual.Instancia.Ordem)
        Linha = Recibo
    End Sub

    ''' <summary>
    ''' Makes a new receipt of the accounts settled: the value paid of them all (their charged value, or their value
    ''' when nothing was charged) and one line per account (description, due date, value paid); with
    ''' Incluir_Saldo_Futuro a last line gives what is still open in Lista_Contas_Em_Aberto; without Detalhar_Contas
    ''' one line sums the accounts up. The receipt is of the customer/supplier of the first account (Preencher_Pagador).
    ''' </summary>
    Public Sub Gerar(Contas As IEnumerable(Of IFinanceiro_Contas), Optional Incluir_Saldo_Futuro As Boolean = False, Optional Detalhar_Contas As Boolean = True)
        Dim Recibo As New Recibos
        Linha_Nova = True
        Iniciar_Recibo(Recibo)
        Dim Cultura = CultureInfo.GetCultureInfo("pt-BR")
        Dim Linhas As New List(Of String)
        Dim Total As Decimal = 0
        For Each Conta In Contas
            Dim Pago = If(Conta.Valor_Total_Cobrado <> 0, Conta.Valor_Total_Cobrado, Conta.Valor_Total)
            Total += Pago
            If Recibo.Ordem_Cli_For = 0 Then Recibo.Ordem_Cli_For = Conta.Ordem_Cli_For
            Linhas.Add(If(String.IsNullOrWhiteSpace(Conta.Descricao), "Conta " & Conta.Ordem, Conta.Descricao.Trim()) &
                       If(Conta.Data_Vencimento.HasValue, " - Venc. " & Conta.Data_Vencimento.Value.ToString("dd/MM/yyyy"), "") &
                       " - " & Pago.ToString("C", Cultura))
        Next
        If Not Detalhar_Contas AndAlso Linhas.Count > 1 Then
            Linhas = New List(Of String) From {"Referente a " & Linhas.Count & " contas - " & Total.ToString("C", Cultura)}
        End If
        If Incluir_Saldo_Futuro AndAlso Lista_Contas_Em_Aberto IsNot Nothing Then
            Dim Saldo = Lista_Contas_Em_Aberto.Sum(Function(C) C.Valor_Total - C.Valor_Pago)
            Linhas.Add("Saldo a vencer: " & Saldo.ToString("C", Cultura))
        End If
        Recibo.Valor = Total
        Recibo.Descricao = String.Join(vbCrLf, Linhas)
        If Recibo.Ordem_Cli_For <> 0 AndAlso Not String.IsNullOrWhiteSpace(Conexao) Then
            Dim Ordem_Cli_For = Recibo.Ordem_Cli_For
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Preencher_Pagador(Recibo, Contexto.Set(Of Cli_For)().AsNoTracking().FirstOrDefault(Function(C) C.Ordem = Ordem_Cli_For))
            End Using
        End If
        Linha = Recibo
    End Sub

    ''' <summary>
    ''' The customer/supplier the receipt is of: his name, CNPJ (else CPF) and address (street and number, complement,
    ''' district, city/state, postcode, the parts he has). Nothing leaves the receipt as it is.
    ''' </summary>
    Public Shared Sub Preencher_Pagador(Recibo As Recibos, Cliente As Cli_For)
        If Cliente Is Nothing Then Exit Sub
        Recibo.Ordem_Cli_For = Cliente.Ordem
        Recibo.Nome_Cli_For = If(Cliente.Nome, "")
        Recibo.CNPJ_CPF = If(String.IsNullOrWhiteSpace(Cliente.CNPJ), If(Cliente.CPF, ""), Cliente.CNPJ)
        Dim Cidade = String.Join("/", {Cliente.Cidade, Cliente.Estado}.Where(Function(P) Not String.IsNullOrWhiteSpace(P)).Select(Function(P) P.Trim()))
        Dim Partes = {String.Join(", ", {Cliente.Endereco, Cliente.Numero}.Where(Function(P) Not String.IsNullOrWhiteSpace(P)).Select(Function(P) P.Trim())),
                      Cliente.Complemento, Cliente.Bairro, Cidade, Cliente.CEP}
        Recibo.Endereco = String.Join(" - ", Partes.Where(Function(P) Not String.IsNullOrWhiteSpace(P)).Select(Function(P) P.Trim()))
    End Sub

    ''' <summary>Finds the receipt number Numero (in a fresh context with Novo_Contexto).</summary>
    Public Overloads Function Acha1(Numero As Integer, Novo_Contexto As Boolean) As Boolean
        Return MyBase.Acha1(Numero, Nothing, Novo_Contexto)
    End Function

    ''' <summary>Writes the receipt with every line typed.</summary>
    Public Overrides Sub Gravar_Linha()
        Guardar_Pagina()
        MyBase.Gravar_Linha()
        Envia_Propriedade_Alterada("Campos_Disponiveis")
    End Sub

    ''' <summary>The line of text of a receipt, as its standard layout prints it.</summary>
    Public Class Linha_Impressa
        Public Property Texto As String
    End Class

    ''' <summary>
    ''' The standard layout of the current receipt: number, value, whom it is from (name, CPF/CNPJ, address), every
    ''' line of its text as a row, the city and date, and the employee responsible.
    ''' </summary>
    Public Function Modelo_Relatorio_Padrao() As Modelo_Relatorio
        Guardar_Pagina()
        Dim Cultura = CultureInfo.GetCultureInfo("pt-BR")
        Dim Modelo As New Modelo_Relatorio("Recibo" & If(Linha.Ordem <> 0, " Nº " & Linha.Ordem, ""))
        Modelo.Coluna("Texto", "Referente a")
        Modelo.Filtro("Valor", Linha.Valor.ToString("C", Cultura))
        Modelo.Filtro(If(Tipo_Empresa_Fornecedor, "Pagamos a", "Recebemos de"), Linha.Nome_Cli_For)
        Modelo.Filtro("CPF/CNPJ", Linha.CNPJ_CPF)
        Modelo.Filtro("Endereço", Linha.Endereco)
        Modelo.Filtro("Local e data", (If(Linha.Cidade, "").Trim() & If(Linha.Data_Recibo.HasValue, ", " & Linha.Data_Recibo.Value.ToString("dd/MM/yyyy"), "")).Trim(" "c, ","c))
        Modelo.Filtro("Responsável", Linha.Nome_Responsavel)
        Modelo.DataSource = _Linhas.Where(Function(T) Not String.IsNullOrWhiteSpace(T)).Select(Function(T) New Linha_Impressa With {.Texto = T}).ToList()
        Return Modelo
    End Function

    ''' <summary>Opens the current receipt in its standard layout (Modelo_Relatorio_Padrao) for preview and printing.</summary>
    Public Sub Abrir_Relatorio_Padrao()
        Relatorio.Abrir1(Modelo_Relatorio_Padrao(), Titulo_Janela:="Recibo")
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return Filtro.Aplicar(Contexto_Pesquisa.Set(Of Recibos)()).OrderByDescending(Function(R) R.Ordem)
    End Function
#End Region

End Class

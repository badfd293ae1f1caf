Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the accounts to pay (open) or paid (Tipo) of the branch, supplier, cost centre (or the centres of a
''' department) and account plan (level 2 or 3) chosen (all when none), whose issue, due or payment date (Filtro_Data)
''' falls in the period: each account under its supplier (Analitico) or one line per supplier (Sintetico,
''' Tipo_Relatorio). Outside the Corporate edition the branch is required, as the screen marks it. Imprimir reads them
''' off the screen's thread; Visualizar_Impressao opens them. Move_Foco is raised when a filter is chosen.
''' </summary>
Public Class Classe_Contas_Pagar_Pagas_Relatorios
    Inherits Classe_Relatorio_Periodo

    Public Const Por_Emissao As String = "Emissão"
    Public Const Por_Vencimento As String = "Vencimento"
    Public Const Por_Pagamento As String = "Pagamento"

    Public Event Move_Foco()

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Centro_Custo As New Detalhes_Sub_Tabela(Of Centro_Custo)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Departamento As New Detalhes_Sub_Tabela(Of Departamentos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Plano_2 As New Detalhes_Sub_Tabela(Of Plano_Contas2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Plano_3 As New Detalhes_Sub_Tabela(Of Plano_Contas3)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>Analitico (each account) or Sintetico (per supplier), as the screen was opened.</summary>
    Public Property Tipo_Relatorio As Tipo_Relatorios_Contas

    Public ReadOnly Property Lista_Tipos As Tipo_Relatorios_Contas_A_Pagar() = {Tipo_Relatorios_Contas_A_Pagar.Analitico_Contas_Pagar, Tipo_Relatorios_Contas_A_Pagar.Analitico_Contas_Pagas}
    Private _Tipo As Tipo_Relatorios_Contas_A_Pagar = Tipo_Relatorios_Contas_A_Pagar.Analitico_Contas_Pagar
    ''' <summary>The accounts to pay (Analitico_Contas_Pagar) or the paid ones (Analitico_Contas_Pagas).</summary>
    Public Property Tipo As Tipo_Relatorios_Contas_A_Pagar
        Get
            Return _Tipo
        End Get
        Set(value As Tipo_Relatorios_Contas_A_Pagar)
            SetProperty(_Tipo, value)
        End Set
    End Property

    Public ReadOnly Property Lista_Filtros_Data As String() = {Por_Vencimento, Por_Emissao, Por_Pagamento}
    Public Property Filtro_Data As String = Por_Vencimento

    ''' <summary>The accounts read by the last Imprimir.</summary>
    Public Property Lista As New List(Of Linha_Conta_Pagar_Paga)

    Public Sub New(Tipo_Relatorio As Tipo_Relatorios_Contas)
        Me.Tipo_Relatorio = If(Tipo_Relatorio = Tipo_Relatorios_Contas.Sintetico, Tipo_Relatorios_Contas.Sintetico, Tipo_Relatorios_Contas.Analitico)
        For Each Detalhe As Detalhes_Sub_Tabela In {Detalhe_Filial, Detalhe_Fornecedor, Detalhe_Centro_Custo, Detalhe_Departamento, Detalhe_Plano_2, Detalhe_Plano_3}
            AddHandler Detalhe.Valor_SalvarChanged, Sub() RaiseEvent Move_Foco()
        Next
    End Sub

    ''' <summary>Starts the screen's filters: the period of the current month, by due date.</summary>
    Public Sub Inicializar()
        Data_Inicial = New Date(Date.Today.Year, Date.Today.Month, 1)
        Data_Final = Data_Inicial.Value.AddMonths(1).AddDays(-1)
        Filtro_Data = If(Tipo = Tipo_Relatorios_Contas_A_Pagar.Analitico_Contas_Pagas, Por_Pagamento, Por_Vencimento)
    End Sub

    ''' <summary>Whether the branch must be given: outside the Corporate edition, as the screen marks the field.</summary>
    Public Function Filial_Requerida() As Boolean
        Return Not Ambiente.Seguranca.Habilita_Corporate AndAlso (Tipo_Relatorio = Tipo_Relatorios_Contas.Analitico OrElse Tipo = Tipo_Relatorios_Contas_A_Pagar.Analitico_Contas_Pagas)
    End Function

    ''' <summary>The accounts one per supplier (Sintetico): how many, their value and what was paid.</summary>
    Public Shared Function Por_Fornecedor(Contas As IEnumerable(Of Linha_Conta_Pagar_Paga)) As List(Of Linha_Conta_Pagar_Paga)
        Return (From C In Contas
                Group C By C.Fornecedor Into Do_Fornecedor = Group
                Order By Fornecedor
                Select New Linha_Conta_Pagar_Paga With {.Fornecedor = Fornecedor, .Contas = Do_Fornecedor.Count(),
                                                        .Valor = Do_Fornecedor.Sum(Function(X) X.Valor), .Valor_Pago = Do_Fornecedor.Sum(Function(X) X.Valor_Pago)}).ToList()
    End Function

    Private Sub Validar()
        If Filial_Requerida() AndAlso Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial")
        Validar_Periodo()
        If Not Lista_Filtros_Data.Contains(Filtro_Data) Then Throw New Campo_Obrigatorio_Branco("Filtro de Data", "Escolha a data pela qual filtrar.")
    End Sub

    Private Function Ler() As List(Of Linha_Conta_Pagar_Paga)
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Pagar = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Pagar)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Pagas = Tipo = Tipo_Relatorios_Contas_A_Pagar.Analitico_Contas_Pagas
        Dim Filial = Chave_Filtro(Detalhe_Filial), Fornecedor = Chave_Filtro(Detalhe_Fornecedor), Centro = Chave_Filtro(Detalhe_Centro_Custo)
        Dim Departamento = Chave_Filtro(Detalhe_Departamento), Plano2 = Chave_Filtro(Detalhe_Plano_2), Plano3 = Chave_Filtro(Detalhe_Plano_3)
        Dim Campo = Filtro_Data
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Do_Departamento = Contexto.Set(Of View_Centro_Custo_Departamento)().Where(Function(D) D.Ordem_Departamento = Departamento).Select(Function(D) D.Ordem_Centro_Custo)
            Dim Do_Plano2 = Contexto.Set(Of Plano_Contas3)().Where(Function(P) P.Ordem_Plano_Contas2 = Plano2).Select(Function(P) P.Ordem)
            Dim Contas = From C In Contexto.Set(Of Financeiro_Contas)().AsNoTracking()
                         Group Join F In Contexto.Set(Of Cli_For)() On C.Ordem_Cli_For Equals F.Ordem Into Fornecedores = Group
                         From F In Fornecedores.DefaultIfEmpty()
                         Group Join CC In Contexto.Set(Of Centro_Custo)() On C.Ordem_Centro_Custo Equals CC.Ordem Into Centros = Group
                         From CC In Centros.DefaultIfEmpty()
                         Group Join P3 In Contexto.Set(Of Plano_Contas3)() On C.Ordem_Plano_Contas3 Equals P3.Ordem Into Planos = Group
                         From P3 In Planos.DefaultIfEmpty()
                         Where C.Pagar_Receber = Pagar AndAlso ((Pagas AndAlso C.Data_Pagamento IsNot Nothing) OrElse (Not Pagas AndAlso C.Situacao = Aberto)) AndAlso
                               (Filial = 0 OrElse C.Ordem_Filial = Filial) AndAlso (Fornecedor = 0 OrElse C.Ordem_Cli_For = Fornecedor) AndAlso
                               (Centro = 0 OrElse C.Ordem_Centro_Custo = Centro) AndAlso (Departamento = 0 OrElse Do_Departamento.Contains(C.Ordem_Centro_Custo)) AndAlso
                               (Plano3 = 0 OrElse C.Ordem_Plano_Contas3 = Plano3) AndAlso (Plano2 = 0 OrElse Do_Plano2.Contains(C.Ordem_Plano_Contas3))
                         Select C, Nome_Fornecedor = F.Nome, Codigo_Fornecedor = F.Codigo, Nome_Centro = CC.Nome, Nome_Plano = P3.Nome
            If Campo = Por_Emissao Then
                Contas = Contas.Where(Function(X) X.C.Data_Emissao >= Inicio AndAlso X.C.Data_Emissao < Fim)
            ElseIf Campo = Por_Pagamento Then
                Contas = Contas.Where(Function(X) X.C.Data_Pagamento >= Inicio AndAlso X.C.Data_Pagamento < Fim)
            Else
                Contas = Contas.Where(Function(X) X.C.Data_Vencimento >= Inicio AndAlso X.C.Data_Vencimento < Fim)
            End If
            Return Contas.ToList().Select(Function(X) New Linha_Conta_Pagar_Paga With {
                .Fornecedor = If(X.Codigo_Fornecedor Is Nothing, "", X.Codigo_Fornecedor & " - " & X.Nome_Fornecedor), .Descricao = X.C.Descricao,
                .Emissao = X.C.Data_Emissao, .Vencimento = X.C.Data_Vencimento, .Pagamento = X.C.Data_Pagamento,
                .Valor = X.C.Valor_Total, .Valor_Pago = X.C.Valor_Pago, .Centro_Custo = If(X.Nome_Centro, ""), .Plano_Contas = If(X.Nome_Plano, ""), .Contas = 1}).
                OrderBy(Function(L) L.Fornecedor).ThenBy(Function(L) If(Campo = Por_Pagamento, L.Pagamento, If(Campo = Por_Emissao, L.Emissao, L.Vencimento))).ToList()
        End Using
    End Function

    ''' <summary>Validates the filters and reads the accounts off the screen's thread; Nothing when none was found.</summary>
    Public Async Function Imprimir() As Task(Of Object)
        Validar()
        Lista = Await Task.Run(Function() Ler())
        If Lista.Count = 0 Then
            S9_Funcoes.Dialogo_Modal.Mostrar("Contas a Pagar", "Nenhuma conta encontrada com os filtros informados.")
            Return Nothing
        End If
        Return If(Tipo_Relatorio = Tipo_Relatorios_Contas.Sintetico, Por_Fornecedor(Lista), Lista)
    End Function

    ''' <summary>Opens the accounts read (Objetos, as Imprimir gave them) over the screen.</summary>
    Public Sub Visualizar_Impressao(Objetos As Object, Tela_Raiz As Object, Tela_Em_Si As Object)
        Dim Pagas = Tipo = Tipo_Relatorios_Contas_A_Pagar.Analitico_Contas_Pagas
        Dim Layout As New Modelo_Relatorio(If(Pagas, "Contas Pagas", "Contas a Pagar") & If(Tipo_Relatorio = Tipo_Relatorios_Contas.Sintetico, " por Fornecedor", ""))
        If Tipo_Relatorio = Tipo_Relatorios_Contas.Sintetico Then
            Layout.Coluna("Fornecedor", "Fornecedor").Coluna("Contas", "Contas", "N0", True).Coluna("Valor", "Valor", "N2", True)
            If Pagas Then Layout.Coluna("Valor_Pago", "Pago", "N2", True)
        Else
            Layout.Paisagem = True
            Layout.Campo_Grupo = "Fornecedor"
            Layout.Titulo_Grupo = "Fornecedor: "
            Layout.Coluna("Descricao", "Descrição").Coluna("Emissao", "Emissão", "dd/MM/yyyy").Coluna("Vencimento", "Vencimento", "dd/MM/yyyy")
            If Pagas Then Layout.Coluna("Pagamento", "Pagamento", "dd/MM/yyyy")
            Layout.Coluna("Centro_Custo", "Centro de Custo").Coluna("Plano_Contas", "Plano de Contas").Coluna("Valor", "Valor", "N2", True)
            If Pagas Then Layout.Coluna("Valor_Pago", "Pago", "N2", True)
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio(Filtro_Data) With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Layout.Filtro("Centro de Custo", Detalhe_Centro_Custo.Valor_Detalhe)
        Layout.Filtro("Departamento", Detalhe_Departamento.Valor_Detalhe)
        Layout.Filtro("Plano de Contas Nível 2", Detalhe_Plano_2.Valor_Detalhe)
        Layout.Filtro("Plano de Contas Nível 3", Detalhe_Plano_3.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(TryCast(Objetos, IEnumerable), Layout)
    End Sub

End Class

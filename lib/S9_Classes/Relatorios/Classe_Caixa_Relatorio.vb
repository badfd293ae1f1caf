Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of a cash register of a branch: the money received and paid in it (its settlements,
''' Financeiro_Formas_Recebimento_Pagamento_v2: money less change, the other forms apart) on the
''' day Data_De or, by period (Rdb_Periodo), from Data_De to Data_Ate. Tipo_Relatorio
''' POR_VALOR_DATA_INICIAL_OU_PERIODO lists each settlement; POR_VALOR_DATA_FINAL one line per day
''' with the money in the register at its end. Both start from the money held before the first day.
''' </summary>
Public Class Classe_Caixa_Relatorio
    Inherits S9Classe_Dados(Of Financeiro_Formas_Recebimento_Pagamento_v2)

    Private _Data_De As Date? = Date.Today
    Private _Data_Ate As Date? = Date.Today
    Private _Rdb_Periodo As Boolean
    Private _Tipo_Relatorio As Tipo_Relatorio_Caixa = Tipo_Relatorio_Caixa.POR_VALOR_DATA_INICIAL_OU_PERIODO

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        ' The register is one of the branch chosen: its code is looked up again among the branch's registers.
        AddHandler Detalhe_Filial.Valor_SalvarChanged, Sub()
                                                           Dim Filial = Ordem(Detalhe_Filial), Codigo = Detalhe_Caixa.Valor_Chave
                                                           Detalhe_Caixa.Filtro = Function(C) C.Ordem_Filial = Filial
                                                           Detalhe_Caixa.Valor_Chave = Nothing
                                                           Detalhe_Caixa.Valor_Chave = Codigo
                                                       End Sub
    End Sub

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Caixa As New Detalhes_Sub_Tabela(Of Caixas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Lista_Tipos_Relatorio As Tipo_Relatorio_Caixa() = {Tipo_Relatorio_Caixa.POR_VALOR_DATA_INICIAL_OU_PERIODO, Tipo_Relatorio_Caixa.POR_VALOR_DATA_FINAL}

    Public Property Data_De As Date?
        Get
            Return _Data_De
        End Get
        Set(value As Date?)
            SetProperty(_Data_De, value)
        End Set
    End Property

    Public Property Data_Ate As Date?
        Get
            Return _Data_Ate
        End Get
        Set(value As Date?)
            SetProperty(_Data_Ate, value)
        End Set
    End Property

    ''' <summary>By period (Data_De to Data_Ate); else the day Data_De alone.</summary>
    Public Property Rdb_Periodo As Boolean
        Get
            Return _Rdb_Periodo
        End Get
        Set(value As Boolean)
            SetProperty(_Rdb_Periodo, value)
        End Set
    End Property

    Public Property Tipo_Relatorio As Tipo_Relatorio_Caixa
        Get
            Return _Tipo_Relatorio
        End Get
        Set(value As Tipo_Relatorio_Caixa)
            SetProperty(_Tipo_Relatorio, value)
        End Set
    End Property

    ''' <summary>The money in the register before the first day of the report.</summary>
    Public Property Saldo_Anterior As Decimal
    ''' <summary>The lines of the last search.</summary>
    Public Property Linhas As New List(Of Linha_Caixa_Relatorio)

    Private ReadOnly Property Inicio As Date
        Get
            Return Data_De.Value.Date
        End Get
    End Property

    Private ReadOnly Property Fim As Date
        Get
            Return If(Rdb_Periodo, Data_Ate.Value, Data_De.Value).Date.AddDays(1)
        End Get
    End Property

    Private Shared Function Ordem(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>Branch, register and date(s) required; the final date not before the first.</summary>
    Public Sub Validar()
        If Ordem(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If Ordem(Detalhe_Caixa) = 0 Then Throw New Campo_Obrigatorio_Branco("Caixa", "O campo 'Caixa' deve ser preenchido.")
        If Not Data_De.HasValue Then
            Dim Campo = If(Rdb_Periodo, "Data Inicial", "Data")
            Throw New Campo_Obrigatorio_Branco(Campo, "O campo '" & Campo & "' deve ser preenchido.")
        End If
        If Rdb_Periodo Then
            If Not Data_Ate.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
            If Data_Ate.Value.Date < Data_De.Value.Date Then Throw New Campo_Incorreto("Data Final", "A data final não pode ser anterior à data inicial.")
        End If
    End Sub

    ''' <summary>The settlements of the register up to the end of the report, the oldest first.</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Caixa = Ordem(Detalhe_Caixa)
        Dim Ate = Fim
        Return Contexto_Pesquisa.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().
            Where(Function(R) R.Ordem_Caixa = Caixa AndAlso R.Data < Ate).
            OrderBy(Function(R) R.Data).ThenBy(Function(R) R.Ordem)
    End Function

    ''' <summary>Validates the filters and reads the settlements of the register (Pesquisa_Concluida follows).</summary>
    Public Sub Pesquisar_Caixa()
        Validar()
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, False, True)
    End Sub

    ''' <summary>
    ''' The lines of the report from the settlements of the register (those before Inicio make the
    ''' balance brought forward): money received counts in, paid counts out, change taken off.
    ''' </summary>
    Public Shared Function Montar_Linhas(Recebimentos As IEnumerable(Of Financeiro_Formas_Recebimento_Pagamento_v2), Inicio As Date, Fim As Date,
                                         Por_Dia As Boolean, ByRef Saldo_Anterior As Decimal) As List(Of Linha_Caixa_Relatorio)
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Sinal = Function(R As Financeiro_Formas_Recebimento_Pagamento_v2) If(R.Pagar_Receber = Receber, 1D, -1D)
        Dim Dinheiro = Function(R As Financeiro_Formas_Recebimento_Pagamento_v2) Sinal(R) * (R.Dinheiro_Valor - R.Troco)
        Dim Datados = Recebimentos.Where(Function(R) R.Data.HasValue).ToList()
        Saldo_Anterior = Datados.Where(Function(R) R.Data.Value < Inicio).Sum(Dinheiro)
        Dim Saldo = Saldo_Anterior
        Dim Linhas As New List(Of Linha_Caixa_Relatorio)
        For Each R In Datados.Where(Function(X) X.Data.Value >= Inicio AndAlso X.Data.Value < Fim).OrderBy(Function(X) X.Data.Value)
            Dim Valor = Dinheiro(R)
            Saldo += Valor
            Dim Linha As Linha_Caixa_Relatorio = If(Por_Dia, Linhas.LastOrDefault(), Nothing)
            If Linha Is Nothing OrElse Linha.Data <> R.Data.Value.Date Then
                Linha = New Linha_Caixa_Relatorio With {.Data = If(Por_Dia, R.Data.Value.Date, R.Data.Value), .Ordem_Movimento = R.Ordem_Movimento,
                                                        .Tipo = If(Por_Dia, "", If(Sinal(R) > 0, "Recebimento", "Pagamento"))}
                Linhas.Add(Linha)
            End If
            If Valor >= 0 Then Linha.Entradas += Valor Else Linha.Saidas -= Valor
            Linha.Outros += Sinal(R) * R.Valor_Total - Valor
            Linha.Saldo = Saldo
        Next
        Return Linhas
    End Function

    ''' <summary>Opens the report of the settlements read by Pesquisar_Caixa.</summary>
    Public Sub Imprimir()
        Dim Por_Dia = Tipo_Relatorio = Tipo_Relatorio_Caixa.POR_VALOR_DATA_FINAL
        Linhas = Montar_Linhas(Lista.Cast(Of Financeiro_Formas_Recebimento_Pagamento_v2)(), Inicio, Fim, Por_Dia, Saldo_Anterior)
        Dim Layout As New Modelo_Relatorio("Relatório de Caixa")
        If Por_Dia Then
            Layout.Coluna("Data", "Data", "dd/MM/yyyy")
        Else
            Layout.Coluna("Data", "Data", "dd/MM/yyyy HH:mm").Coluna("Tipo", "Tipo").Coluna("Ordem_Movimento", "Movimento")
        End If
        Layout.Coluna("Entradas", "Entradas", "N2", True).Coluna("Saidas", "Saídas", "N2", True).Coluna("Outros", "Outras Formas", "N2", True).Coluna("Saldo", "Saldo", "N2")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Caixa", Detalhe_Caixa.Valor_Detalhe)
        Layout.Cabecalho.Add(New Campo_Relatorio(If(Rdb_Periodo, "Período", "Data")) With {
                             .Text = Inicio.ToString("dd/MM/yyyy") & If(Rdb_Periodo, " a " & Data_Ate.Value.ToString("dd/MM/yyyy"), "")})
        Layout.Filtro("Saldo anterior", Saldo_Anterior, "N2")
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class

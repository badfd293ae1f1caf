Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the card accounts to receive (credit, debit and voucher card slips, Financeiro_Contas) of a branch, of
''' the card administrator chosen (all when none), issued or due (Data_Considerar) between two dates: listed by
''' administrator with its subtotal (Analitico) or one line per administrator (Sintetico). Pesquisar_Cartoes reads
''' them and raises Pesquisa_Concluida; Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Cartao_Credito_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Const Emissao As String = "Emissão"
    Public Const Vencimento As String = "Vencimento"
    Public Const Crescente As String = "Crescente"
    Public Const Decrescente As String = "Decrescente"

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, Financeiro_Contas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Adm_Cartao As New Detalhes_Sub_Tabela(Of Administradoras_Cartao, Financeiro_Contas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Codigo")

    Public ReadOnly Property Lista_Datas As String() = {Emissao, Vencimento}
    Public Property Data_Considerar As String = Vencimento
    Public ReadOnly Property Lista_Tipos As Tipo_Relatorios_Contas() = {Tipo_Relatorios_Contas.Analitico, Tipo_Relatorios_Contas.Sintetico}
    Public Property Tipo As Tipo_Relatorios_Contas = Tipo_Relatorios_Contas.Analitico
    Public ReadOnly Property Lista_Ordem As String() = {Crescente, Decrescente}
    Public Property Ordem As String = Crescente
    Public Property Cartao_Credito As Boolean = True
    Public Property Cartao_Debito As Boolean = True
    Public Property Cartao_Convenio As Boolean = True

    ''' <summary>The accounts read by the last search.</summary>
    Public Property Lista As New List(Of Financeiro_Contas)

    ''' <summary>The codes (Tipo) of the kinds of card ticked.</summary>
    Public Function Tipos_Marcados() As List(Of String)
        Dim Tipos As New List(Of String)
        If Cartao_Credito Then Tipos.Add(Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Cart_o_de_Cr_dito))
        If Cartao_Debito Then Tipos.Add(Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Cart_o_de_D_bito))
        If Cartao_Convenio Then Tipos.Add(Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Cart_o_de_Conv_nio))
        Return Tipos
    End Function

    ''' <summary>The date the report goes by: the issue or the due date.</summary>
    Public Function Data_Da_Conta(Conta As Financeiro_Contas) As Date?
        Return If(Data_Considerar = Emissao, Conta.Data_Emissao, Conta.Data_Vencimento)
    End Function

    ''' <summary>Raises the validation exception of the first filter left empty or wrong.</summary>
    Public Sub Validar()
        If Detalhe_Filial.Valor_Salvar Is Nothing OrElse CInt(Detalhe_Filial.Valor_Salvar) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        Validar_Periodo()
        If Tipos_Marcados().Count = 0 Then Throw New Campo_Obrigatorio_Branco("Tipo", "Marque ao menos um tipo de cartão.")
    End Sub

    ''' <summary>The card accounts to receive of the branch, administrator (all when ""), kinds and period, by the date considered.</summary>
    Public Overridable Function Monta_Query(Contas As IQueryable(Of Financeiro_Contas)) As IQueryable(Of Financeiro_Contas)
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Filial = CInt(Detalhe_Filial.Valor_Salvar)
        Dim Administradora = If(Detalhe_Adm_Cartao.Valor_Salvar Is Nothing, "", CStr(Detalhe_Adm_Cartao.Valor_Salvar).Trim())
        Dim Tipos = Tipos_Marcados()
        Dim De = Data_Inicial.Value.Date, Ate = Data_Final.Value.Date.AddDays(1)
        Dim Consulta = Contas.Where(Function(C) C.Pagar_Receber = Receber AndAlso C.Ordem_Filial = Filial AndAlso Tipos.Contains(C.Tipo) AndAlso
                                                (Administradora = "" OrElse C.Codigo_Administradoras_Cartao = Administradora))
        If Data_Considerar = Emissao Then
            Consulta = Consulta.Where(Function(C) C.Data_Emissao >= De AndAlso C.Data_Emissao < Ate)
        Else
            Consulta = Consulta.Where(Function(C) C.Data_Vencimento >= De AndAlso C.Data_Vencimento < Ate)
        End If
        Return Consulta
    End Function

    ''' <summary>The accounts by administrator, then by the date considered in the order asked.</summary>
    Public Function Ordenar(Contas As IEnumerable(Of Financeiro_Contas)) As List(Of Financeiro_Contas)
        Dim Por_Administradora = Contas.OrderBy(Function(C) C.Codigo_Administradoras_Cartao)
        If Ordem = Decrescente Then Return Por_Administradora.ThenByDescending(Function(C) Data_Da_Conta(C)).ToList()
        Return Por_Administradora.ThenBy(Function(C) Data_Da_Conta(C)).ToList()
    End Function

    ''' <summary>Validates the filters and reads the accounts; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Cartoes()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Lista = Ordenar(Monta_Query(Contexto.Set(Of Financeiro_Contas)().AsNoTracking()).ToList())
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the accounts read: each one under its administrator, or one line per administrator.</summary>
    Public Sub Abrir_Relatorios()
        Dim Layout As New Modelo_Relatorio("Contas a Receber - Cartões " & If(Tipo = Tipo_Relatorios_Contas.Sintetico, "(Sintético)", "(Analítico)"))
        Dim Linhas As IEnumerable
        If Tipo = Tipo_Relatorios_Contas.Sintetico Then
            Linhas = (From C In Lista Group C By C.Codigo_Administradoras_Cartao Into Grupo = Group
                      Select New With {.Administradora = Codigo_Administradoras_Cartao, .Quantidade = Grupo.Count(),
                                       .Valor_Total = Grupo.Sum(Function(C) C.Valor_Total), .Valor_Taxa = Grupo.Sum(Function(C) C.Valor_Taxa)}).ToList()
            Layout.Coluna("Administradora", "Administradora").Coluna("Quantidade", "Quantidade", "N0", True).
                Coluna("Valor_Taxa", "Taxa", "N2", True).Coluna("Valor_Total", "Valor", "N2", True)
        Else
            Linhas = Lista
            Layout.Campo_Grupo = "Codigo_Administradoras_Cartao"
            Layout.Titulo_Grupo = "Administradora: "
            Layout.Coluna("Data_Emissao", "Emissão", "dd/MM/yyyy").Coluna("Data_Vencimento", "Vencimento", "dd/MM/yyyy").
                Coluna("Codigo_Cliente", "Cliente").Coluna("Cartao_Numero", "Cartão").Coluna("Descricao", "Descrição").
                Coluna("Valor_Taxa", "Taxa", "N2", True).Coluna("Valor_Total", "Valor", "N2", True)
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período (" & Data_Considerar & ")") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Administradora", Detalhe_Adm_Cartao.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class

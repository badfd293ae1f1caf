Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the card accounts of a branch by seller: those of the card accounts report (Classe_Cartao_Credito_Relatorio:
''' administrator, kinds of card, period) still to receive or already received (Tipo_Receber_Recebidos), of the seller
''' chosen (all when none), listed under each seller with his subtotal. Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Cartoes_Relatorios
    Inherits Classe_Cartao_Credito_Relatorio

    Public Enum Tipos_Receber_Recebidos
        A_Receber
        Recebidos
    End Enum

    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")

    Public ReadOnly Property Lista_Tipos_Receber_Recebidos As Tipos_Receber_Recebidos() = {Tipos_Receber_Recebidos.A_Receber, Tipos_Receber_Recebidos.Recebidos}
    Public Property Tipo_Receber_Recebidos As Tipos_Receber_Recebidos = Tipos_Receber_Recebidos.A_Receber

    Public Sub New()
        Data_Considerar = Emissao
    End Sub

    ''' <summary>The card accounts of the base filters that are open (to receive) or settled (received), of the seller chosen.</summary>
    Public Overrides Function Monta_Query(Contas As IQueryable(Of Financeiro_Contas)) As IQueryable(Of Financeiro_Contas)
        Dim Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(If(Tipo_Receber_Recebidos = Tipos_Receber_Recebidos.Recebidos, Situacao_Conta.Efetivada, Situacao_Conta.Em_Aberto))
        Dim Vendedor = CInt(If(Detalhe_Vendedor.Valor_Salvar, 0))
        Return MyBase.Monta_Query(Contas).Where(Function(C) C.Situacao = Situacao AndAlso (Vendedor = 0 OrElse C.Ordem_Vendedor1 = Vendedor))
    End Function

    ''' <summary>Prints the accounts read under their seller, each with its subtotal.</summary>
    Public Sub Abrir_Relatorio()
        Dim Ordens = Lista.Select(Function(C) C.Ordem_Vendedor1).Distinct().ToList()
        Dim Vendedores As Dictionary(Of Integer, String)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Vendedores = Contexto.Set(Of Funcionarios)().AsNoTracking().Where(Function(F) Ordens.Contains(F.Ordem)).
                ToDictionary(Function(F) F.Ordem, Function(F) F.Codigo & " - " & F.Apelido)
        End Using
        Dim Linhas = Lista.Select(Function(C) New With {.Vendedor = If(Vendedores.ContainsKey(C.Ordem_Vendedor1), Vendedores(C.Ordem_Vendedor1), "Sem vendedor"),
                                                        C.Data_Emissao, C.Data_Vencimento, C.Codigo_Administradoras_Cartao, C.Codigo_Cliente,
                                                        C.Cartao_Numero, C.Valor_Taxa, C.Valor_Total}).
                           OrderBy(Function(L) L.Vendedor).ThenBy(Function(L) L.Data_Emissao).ToList()
        Dim Layout As New Modelo_Relatorio("Cartões " & If(Tipo_Receber_Recebidos = Tipos_Receber_Recebidos.Recebidos, "Recebidos", "a Receber") & " por Vendedor")
        Layout.Campo_Grupo = "Vendedor"
        Layout.Titulo_Grupo = "Vendedor: "
        Layout.Coluna("Data_Emissao", "Emissão", "dd/MM/yyyy").Coluna("Data_Vencimento", "Vencimento", "dd/MM/yyyy").
            Coluna("Codigo_Administradoras_Cartao", "Administradora").Coluna("Codigo_Cliente", "Cliente").Coluna("Cartao_Numero", "Cartão").
            Coluna("Valor_Taxa", "Taxa", "N2", True).Coluna("Valor_Total", "Valor", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período (" & Data_Considerar & ")") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Administradora", Detalhe_Adm_Cartao.Valor_Detalhe)
        Layout.Filtro("Vendedor", Detalhe_Vendedor.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class

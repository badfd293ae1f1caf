Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the returned cheques still to receive: the open receivables (Financeiro_Contas) that charge a customer
''' again for a cheque of his that came back (related to it by Ordem_Financeiro_Relacao, the cheque Devolvido), of the
''' branch, cash register and customer chosen (all when none), by customer or by date.
''' </summary>
Public Class Classe_Cheques_Devolvidos_Relatorio
    Inherits S9Classe_Dados(Of Financeiro_Contas)

    Public Const Por_Cliente As String = "Cliente"
    Public Const Por_Data As String = "Data"

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Caixa As New Detalhes_Sub_Tabela(Of Caixas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Lista_Ordem As String() = {Por_Cliente, Por_Data}
    Public Property Ordem As String = Por_Cliente


    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Em_Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Devolvido = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Devolvido)
        Dim Filial = Chave_Filtro(Detalhe_Filial), Caixa = Chave_Filtro(Detalhe_Caixa), Cliente = Chave_Filtro(Detalhe_Cli_For)
        Dim Consulta = From R In Contexto_Pesquisa.Set(Of Financeiro_Contas)()
                       Join C In Contexto_Pesquisa.Set(Of Financeiro_Contas)() On R.Ordem_Financeiro_Relacao Equals C.Ordem
                       Join P In Contexto_Pesquisa.Set(Of Cli_For)() On R.Ordem_Cli_For Equals P.Ordem
                       Where R.Pagar_Receber = Receber AndAlso R.Situacao = Em_Aberto AndAlso C.Situacao = Devolvido AndAlso
                             (Filial = 0 OrElse R.Ordem_Filial = Filial) AndAlso (Caixa = 0 OrElse R.Ordem_Caixa = Caixa) AndAlso
                             (Cliente = 0 OrElse R.Ordem_Cli_For = Cliente)
                       Select New Linha_Cheque_Devolvido With {.Codigo_Cliente = P.Codigo, .Cliente = P.Nome, .Cheque_Numero = C.Cheque_Numero,
                                                               .Data_Devolucao = R.Data_Emissao, .Data_Vencimento = R.Data_Vencimento,
                                                               .Valor_Cheque = C.Valor_Total, .Valor_Total = R.Valor_Total}
        If Ordem = Por_Data Then Return Consulta.OrderBy(Function(L) L.Data_Devolucao).ThenBy(Function(L) L.Cliente)
        Return Consulta.OrderBy(Function(L) L.Cliente).ThenBy(Function(L) L.Data_Devolucao)
    End Function

    ''' <summary>Reads the returned cheques of the filters (Lista); Pesquisa_Concluida follows.</summary>
    Public Sub Pesquisar_Cheques_Devolvidos()
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, False, True)
    End Sub

    ''' <summary>Prints the returned cheques read.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Cheques Devolvidos a Receber")
        If Ordem = Por_Cliente Then
            Layout.Campo_Grupo = "Codigo_Cliente+Cliente"
            Layout.Titulo_Grupo = "Cliente: "
        Else
            Layout.Coluna("Cliente", "Cliente")
        End If
        Layout.Coluna("Cheque_Numero", "Cheque").Coluna("Data_Devolucao", "Devolução", "dd/MM/yyyy").Coluna("Data_Vencimento", "Vencimento", "dd/MM/yyyy").
            Coluna("Valor_Cheque", "Valor do Cheque", "N2", True).Coluna("Valor_Total", "A Receber", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Caixa", Detalhe_Caixa.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Cli_For.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class

Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The collection order of a carrier: the sales (exits) whose delivery goes by the carrier chosen
''' (Movimento_Entrega.Ordem_Transportadora) and, when chosen, the freight (Ordem_Frete), with the customer, the
''' destination, the weight and the value. Imprimir reads them and opens the report.
''' </summary>
Public Class Classe_Rel_Ordem_Coleta
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public ReadOnly Property Detalhe_Transportadora As New Detalhes_Sub_Tabela(Of View_Frete_Transporte_Transportadora)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Frete As New Detalhes_Sub_Tabela(Of Frete)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The orders the list can take (the screen's list box).</summary>
    Public ReadOnly Property Lista_Tipos As String() = {"Venda", "Data", "Cliente", "Destino"}

    ''' <summary>The order of the list chosen, as the log names the report printed.</summary>
    Public Property Tipo_Selecionado As String = "Venda"

    ''' <summary>Only the sales (operation kind Venda) are listed, not the other exits delivered.</summary>
    Public Property Apenas_Vendas As Boolean

    ''' <summary>The carrier is required; the sales of its deliveries are read and the report opens.</summary>
    Public Async Function Imprimir() As Task
        Dim Transportadora = Chave_Filtro(Detalhe_Transportadora), Frete_Escolhido = Chave_Filtro(Detalhe_Frete)
        If Transportadora = 0 Then Throw New Campo_Obrigatorio_Branco("Transportadora", "O campo 'Transportadora' deve ser preenchido.")
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Venda = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Venda)), Somente_Vendas = Apenas_Vendas
        Dim Linhas = Await Task.Run(
            Function()
                Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                    Return (From E In Contexto.Set(Of Movimento_Entrega)().AsNoTracking()
                            Join M In Contexto.Set(Of Movimento)() On E.Ordem_Movimento Equals M.Ordem
                            Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem
                            Group Join F In Contexto.Set(Of Frete)() On E.Ordem_Frete Equals F.Ordem Into Fretes = Group
                            From F In Fretes.DefaultIfEmpty()
                            Where E.Ordem_Transportadora = Transportadora AndAlso (Frete_Escolhido = 0 OrElse E.Ordem_Frete = Frete_Escolhido) AndAlso
                                  M.Entrada_Saida = Saida AndAlso (Not Somente_Vendas OrElse M.Tipo_Operacao = Venda)
                            Order By M.Sequencia
                            Select New Linha_Ordem_Coleta With {.Frete = If(F Is Nothing, "", F.Nome), .Data = M.Data, .Sequencia = M.Sequencia,
                                                                .Cliente = C.Nome, .Cidade = E.Cidade & "/" & E.Estado, .Peso = M.Peso_Final,
                                                                .Valor = M.Preco_Final_Somado}).ToList()
                End Using
            End Function)
        Select Case Tipo_Selecionado
            Case "Data" : Linhas = Linhas.OrderBy(Function(L) L.Data).ThenBy(Function(L) L.Sequencia).ToList()
            Case "Cliente" : Linhas = Linhas.OrderBy(Function(L) L.Cliente).ThenBy(Function(L) L.Sequencia).ToList()
            Case "Destino" : Linhas = Linhas.OrderBy(Function(L) L.Cidade).ThenBy(Function(L) L.Sequencia).ToList()
        End Select
        Dim Layout As New Modelo_Relatorio("Ordem de Coleta")
        Layout.Coluna("Sequencia", "Venda").Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Cliente", "Cliente").Coluna("Cidade", "Destino").
            Coluna("Frete", "Frete").Coluna("Peso", "Peso", "N3", True).Coluna("Valor", "Valor", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Transportadora", Detalhe_Transportadora.Valor_Detalhe)
        Layout.Filtro("Frete", Detalhe_Frete.Valor_Detalhe)
        Relatorio.Abrir(Linhas, Layout)
    End Function

End Class

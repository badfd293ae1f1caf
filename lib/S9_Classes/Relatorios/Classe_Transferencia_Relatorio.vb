Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The report of the transfer open on the transfer screen: its number and date, the branch it leaves from and the
''' one it goes to, and its products (not deleted) with quantity, unit value and total; by product name, or in the
''' order typed (Ordem 1).
''' </summary>
Public Class Classe_Transferencia_Relatorio

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    ''' <summary>0: by product name; 1: in the order the products were typed.</summary>
    Public Property Ordem As Integer

    Public Property Sequencia As Integer
    Public Property Data As Date?
    Public Property Filial_Origem As String
    Public Property Filial_Destino As String

    ''' <summary>The products read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Transferencia_Relatorio)

    ''' <summary>The lines of the products of a transfer, in the order asked.</summary>
    Public Shared Function Montar_Linhas(Itens As IEnumerable(Of Movimento_Item), Ordem As Integer) As List(Of Linha_Transferencia_Relatorio)
        Dim Linhas = Itens.Select(Function(I) New Linha_Transferencia_Relatorio With {
                                      .Codigo = I.Codigo, .Produto = If(I.Linha_Banco_Dados Is Nothing, "", I.Linha_Banco_Dados.Nome),
                                      .Quantidade = I.Quantidade, .Preco_Unitario = I.Preco_Unitario, .Valor_Total = I.Preco_Total_Com_Desconto}).ToList()
        Return If(Ordem = 1, Linhas, Linhas.OrderBy(Function(L) L.Produto).ToList())
    End Function

    ''' <summary>Reads the transfer of the screen's controller (it must have one open with products); Pesquisa_Concluida tells the end (or the error).</summary>
    Public Sub Pesquisar_Transferencia(Controlador As Classe_Saida_Tela_Transferencia)
        Dim Erro As Exception = Nothing
        Try
            If Controlador Is Nothing OrElse Controlador.Linha Is Nothing OrElse Controlador.Linha.Ordem = 0 Then Throw New Lista_Esta_Vazia("Transferência", "Abra uma transferência para imprimir o relatório.")
            Dim Itens = Controlador.Controlador_Itens.Lista_Sem_Excluidos
            If Itens.Count = 0 Then Throw New Lista_Esta_Vazia("Produtos", "A transferência não tem produtos.")
            Sequencia = Controlador.Linha.Sequencia
            Data = Controlador.Linha.Data
            Dim Origem = Controlador.Linha.Ordem_Filial
            Dim Destino = If(Controlador.Controlador_Saida_Transferencia.Linha Is Nothing, 0, Controlador.Controlador_Saida_Transferencia.Linha.Ordem_Filial_Para)
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Filial_Origem = Contexto.Set(Of Filiais)().Where(Function(F) F.Ordem = Origem).Select(Function(F) F.Nome).FirstOrDefault()
                Filial_Destino = Contexto.Set(Of Filiais)().Where(Function(F) F.Ordem = Destino).Select(Function(F) F.Nome).FirstOrDefault()
            End Using
            Linhas = Montar_Linhas(Itens, Ordem)
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the transfer read.</summary>
    Public Sub Abrir_Relatorios()
        Dim Layout As New Modelo_Relatorio("Transferência entre Filiais")
        Layout.Coluna("Codigo", "Código").Coluna("Produto", "Produto").Coluna("Quantidade", "Quantidade", "N3", True).
            Coluna("Preco_Unitario", "Valor unitário", "N2").Coluna("Valor_Total", "Valor total", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Transferência", Sequencia)
        Layout.Filtro("Data", If(Data.HasValue, Data.Value.ToString("dd/MM/yyyy"), ""))
        Layout.Filtro("Origem", Filial_Origem)
        Layout.Filtro("Destino", Filial_Destino)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class

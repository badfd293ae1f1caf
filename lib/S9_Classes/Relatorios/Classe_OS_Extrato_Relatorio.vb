Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The extract of a service order (printed from the order's screens): its number, customer, dates,
''' the item it is about, its details under the names the order settings give them, and the
''' products and services of its movement with their values.
''' </summary>
Public Class Classe_OS_Extrato_Relatorio
    Inherits JaltaRio_Classe_Dados.BindableBase

    Private ReadOnly _Ordem_Ordem_Servico As Integer
    Private ReadOnly _Configuracao As Classe_Configuracoes_Gerais_Ordem_Servico
    Private _Imprimir_Direto As Boolean

    Public Event Pesquisa_Concluida As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventHandler

    Public Sub New(Ordem_Ordem_Servico As Integer, Configuracao As Classe_Configuracoes_Gerais_Ordem_Servico)
        _Ordem_Ordem_Servico = Ordem_Ordem_Servico
        _Configuracao = Configuracao
    End Sub

    Public Property Ordem_Servico As Movimento_Ordem_Servico
    Public Property Movimento As Movimento
    Public Property Cliente As Cli_For
    ''' <summary>The products and services of the order's movement.</summary>
    Public Property Itens As New List(Of View_Movimento_Prod_Serv)

    ''' <summary>The details of the order filled in, each under its configured name (Detalhe N when it has none).</summary>
    Public Function Detalhes() As List(Of KeyValuePair(Of String, String))
        Dim Lista As New List(Of KeyValuePair(Of String, String))
        If Ordem_Servico Is Nothing Then Return Lista
        For i = 1 To 8
            Dim Valor = CStr(GetType(Movimento_Ordem_Servico).GetProperty("Detalhe_" & i).GetValue(Ordem_Servico))
            If String.IsNullOrWhiteSpace(Valor) Then Continue For
            Dim Nome = If(_Configuracao Is Nothing, Nothing, CStr(GetType(Classe_Configuracoes_Gerais_Ordem_Servico).GetProperty("NOME_DETALHE" & i).GetValue(_Configuracao)))
            Lista.Add(New KeyValuePair(Of String, String)(If(String.IsNullOrWhiteSpace(Nome), "Detalhe " & i, Nome), Valor))
        Next
        Return Lista
    End Function

    ''' <summary>
    ''' Reads the order, its movement, customer and items; Pesquisa_Concluida follows (with the
    ''' error, if any). Imprimir_Direto: the extract goes to the printer without preview.
    ''' </summary>
    Public Sub Pesquisar_Ordem_Servico(Imprimir_Direto As Boolean)
        _Imprimir_Direto = Imprimir_Direto
        Dim Erro As Exception = Nothing
        Try
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Ordem_Servico = Contexto.Set(Of Movimento_Ordem_Servico)().AsNoTracking().FirstOrDefault(Function(O) O.Ordem = _Ordem_Ordem_Servico)
                If Ordem_Servico Is Nothing Then Throw New InvalidOperationException("A ordem de serviço não foi encontrada. Grave-a antes de imprimir o extrato.")
                Dim Ordem_Movimento = Ordem_Servico.Ordem_Movimento
                Movimento = Contexto.Set(Of Movimento)().AsNoTracking().FirstOrDefault(Function(M) M.Ordem = Ordem_Movimento)
                Dim Ordem_Cliente = If(Movimento Is Nothing, 0, Movimento.Ordem_Cli_For)
                Cliente = Contexto.Set(Of Cli_For)().AsNoTracking().FirstOrDefault(Function(C) C.Ordem = Ordem_Cliente)
                Itens = Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking().
                    Where(Function(I) I.Ordem_Movimento = Ordem_Movimento AndAlso Not I.Linha_Excluida).OrderBy(Function(I) I.Numero_Linha).ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs(Itens.Count, Itens, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>
    ''' The extract of the order read as lines of text (the e-mail's PDF): the company, its number, customer, date, item and
    ''' details, then its products and services with their values and the total.
    ''' </summary>
    Public Function Linhas_Texto() As List(Of String)
        Dim Linhas As New List(Of String) From {Ambiente.Sistema.Nome_Empresa, "Extrato da Ordem de Serviço " & Ordem_Servico.Numero}
        If Cliente IsNot Nothing Then Linhas.Add("Cliente: " & Cliente.Codigo & " - " & Cliente.Nome)
        If Movimento IsNot Nothing Then Linhas.Add("Data: " & Movimento.Data?.ToString("dd/MM/yyyy"))
        Linhas.Add("Item: " & Ordem_Servico.Nome_Prod_Serv)
        Linhas.AddRange(Detalhes().Select(Function(D) D.Key & ": " & D.Value))
        Linhas.Add("")
        Linhas.AddRange(Itens.Select(Function(I) I.Codigo & "  " & I.Nome & "  " & I.Quantidade.ToString("N2") & " x " & I.Preco_Unitario.ToString("N2") & " = " & I.Preco_Total_Com_Desconto.ToString("N2")))
        Linhas.Add("Total: " & Itens.Sum(Function(I) I.Preco_Total_Com_Desconto).ToString("N2"))
        Return Linhas
    End Function

    ''' <summary>Opens (or prints) the extract of the order read.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Extrato da Ordem de Serviço " & If(Ordem_Servico Is Nothing, "", Ordem_Servico.Numero))
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Descrição").Coluna("Quantidade", "Qtde", "N2").
            Coluna("Preco_Unitario", "Unitário", "N2").Coluna("Preco_Total_Com_Desconto", "Total", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        If Cliente IsNot Nothing Then Layout.Filtro("Cliente", Cliente.Codigo & " - " & Cliente.Nome)
        If Movimento IsNot Nothing Then Layout.Filtro("Data", Movimento.Data, "dd/MM/yyyy")
        If Ordem_Servico IsNot Nothing Then
            Layout.Filtro("Item", Ordem_Servico.Nome_Prod_Serv)
            Layout.Filtro("Entregue em", Ordem_Servico.Entregue_Data, "dd/MM/yyyy")
            Layout.Filtro("Entregue para", Ordem_Servico.Entregue_Para)
        End If
        For Each Detalhe In Detalhes()
            Layout.Filtro(Detalhe.Key, Detalhe.Value)
        Next
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Itens, Layout, _Imprimir_Direto)
    End Sub

End Class

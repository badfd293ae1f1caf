Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the services of the service orders of a branch and period, concluded or not (the situation chosen;
''' all by default), of the customer and service chosen (all when none). Analítico lists the services under their
''' situation, Sintético one line per service in each situation. Pesquisar_OS_Concluido_N_Concluido reads them and
''' raises Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_OS_Concluido_N_Concluido_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Servico As New Detalhes_Sub_Tabela(Of Prod_Serv)(Conexao, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Tipo_Impressao As JaltaRioClasseItem_Dados() = {New JaltaRioClasseItem_Dados(False, "Analítico"), New JaltaRioClasseItem_Dados(True, "Sintético")}

    Private _Tipo_Impressao_Selecionado As JaltaRioClasseItem_Dados = Tipo_Impressao(0)
    ''' <summary>Analítico (Valor False) or Sintético (Valor True).</summary>
    Public Property Tipo_Impressao_Selecionado As JaltaRioClasseItem_Dados
        Get
            Return _Tipo_Impressao_Selecionado
        End Get
        Set(value As JaltaRioClasseItem_Dados)
            SetProperty(_Tipo_Impressao_Selecionado, value)
        End Set
    End Property

    ''' <summary>The situations offered (Adiciona_Situacao): all, concluded, not concluded (Valor Nothing, True, False).</summary>
    Public ReadOnly Property Lista_Situacao_Movimento As New ObservableCollection(Of Enum_Combo)

    Private _Lista_Situacao_Movimento_Selecionado As Enum_Combo
    Public Property Lista_Situacao_Movimento_Selecionado As Enum_Combo
        Get
            Return _Lista_Situacao_Movimento_Selecionado
        End Get
        Set(value As Enum_Combo)
            SetProperty(_Lista_Situacao_Movimento_Selecionado, value)
        End Set
    End Property

    ''' <summary>The services read by the last search, in the situation chosen.</summary>
    Public Property Lista As New List(Of Linha_OS_Servico)

    ''' <summary>Offers the situations and chooses all of them.</summary>
    Public Sub Adiciona_Situacao()
        Lista_Situacao_Movimento.Clear()
        Lista_Situacao_Movimento.Add(New Enum_Combo(Nothing, "T", "Todas", Nothing))
        Lista_Situacao_Movimento.Add(New Enum_Combo(True, "C", "Concluídas", Nothing))
        Lista_Situacao_Movimento.Add(New Enum_Combo(False, "N", "Não Concluídas", Nothing))
        Lista_Situacao_Movimento_Selecionado = Lista_Situacao_Movimento(0)
    End Sub

    ''' <summary>Branch and dates required.</summary>
    Public Sub Validar()
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        Validar_Periodo()
    End Sub

    ''' <summary>The services of the situation (Nothing: all).</summary>
    Public Shared Function Servicos(Linhas As IEnumerable(Of Linha_OS_Servico), Concluido As Boolean?) As List(Of Linha_OS_Servico)
        Return Linhas.Where(Function(L) Not Concluido.HasValue OrElse L.Concluido = Concluido.Value).ToList()
    End Function

    ''' <summary>The services added up per situation and service (their quantity and total).</summary>
    Public Shared Function Por_Servico(Linhas As IEnumerable(Of Linha_OS_Servico)) As List(Of Linha_OS_Servico)
        Return (From L In Linhas Group L By L.Concluido, L.Servico Into Do_Servico = Group Order By Concluido Descending, Servico
                Select New Linha_OS_Servico With {.Concluido = Concluido, .Servico = Servico, .Quantidade = Do_Servico.Sum(Function(X) X.Quantidade),
                                                  .Total = Do_Servico.Sum(Function(X) X.Total)}).ToList()
    End Function

    ''' <summary>The services of the filters in the situation chosen (Lista); Pesquisa_Concluida follows (with the error, if any).</summary>
    Public Sub Pesquisar_OS_Concluido_N_Concluido()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Dim Situacao = If(Lista_Situacao_Movimento_Selecionado Is Nothing, Nothing, CType(Lista_Situacao_Movimento_Selecionado.Valor, Boolean?))
            Lista = Servicos(Linha_OS_Servico.Ler(Chave_Filtro(Detalhe_Filial), Data_Inicial.Value, Data_Final.Value, Chave_Filtro(Detalhe_Cliente), Chave_Filtro(Detalhe_Servico), 0), Situacao)
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the services read: under their situation, or one line per service in each situation.</summary>
    Public Sub Abrir_Relatorio()
        Dim Sintetico = Tipo_Impressao_Selecionado IsNot Nothing AndAlso CBool(Tipo_Impressao_Selecionado.Valor)
        Dim Layout As New Modelo_Relatorio("OS - Concluído x Não Concluído" & If(Sintetico, " - Sintético", ""))
        Layout.Campo_Grupo = "Situacao"
        Layout.Titulo_Grupo = "Situação: "
        If Sintetico Then
            Layout.Coluna("Servico", "Serviço").Coluna("Quantidade", "Qtde", "N2", True).Coluna("Total", "Total", "N2", True)
        Else
            Layout.Coluna("Numero", "OS").Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Cliente", "Cliente").Coluna("Servico", "Serviço").
                Coluna("Quantidade", "Qtde", "N2", True).Coluna("Total", "Total", "N2", True)
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
        Layout.Filtro("Serviço", Detalhe_Servico.Valor_Detalhe)
        If Lista_Situacao_Movimento_Selecionado IsNot Nothing Then Layout.Filtro("Situação", Lista_Situacao_Movimento_Selecionado.Nome)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(If(Sintetico, Por_Servico(Lista), Lista), Layout)
    End Sub

End Class

Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Base of the reports of the service orders by customer and by technician: the orders of the branch and customer
''' chosen (all when none) opened in the period, in the situation and general kind chosen, finalized (delivered) in the
''' finalization period when one is given, under their group (Grupo). Pesquisar reads them and raises
''' Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public MustInherit Class Classe_OS_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Protected Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")

    Public Property Data_Inicial_Conclusao As Date?
    Public Property Data_Final_Conclusao As Date?

    Public ReadOnly Property Lista_Situacao As New ObservableCollection(Of Enum_Combo)

    Private _Situacao_Selecionada As Enum_Combo
    Public Property Situacao_Selecionada As Enum_Combo
        Get
            Return _Situacao_Selecionada
        End Get
        Set(value As Enum_Combo)
            SetProperty(_Situacao_Selecionada, value)
        End Set
    End Property

    Public ReadOnly Property Lista_Tipo_OS As New ObservableCollection(Of Enum_Combo)

    Private _Tipo_OS_Selecionado As Enum_Combo
    Public Property Tipo_OS_Selecionado As Enum_Combo
        Get
            Return _Tipo_OS_Selecionado
        End Get
        Set(value As Enum_Combo)
            SetProperty(_Tipo_OS_Selecionado, value)
        End Set
    End Property

    ''' <summary>The orders read by the last search.</summary>
    Public Property Lista As New List(Of Linha_OS)

    ''' <summary>The technician chosen (Nothing: the report has no technician filter).</summary>
    Protected Overridable ReadOnly Property Filtro_Tecnico As Detalhes_Sub_Tabela
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>The value an order is ordered and grouped by.</summary>
    Protected MustOverride Function Grupo(Linha As Linha_OS) As String

    ''' <summary>The error of a finalization date (Final: the final one; else the initial one).</summary>
    Protected MustOverride Function Erro_Conclusao(Final As Boolean, Mensagem As String) As Exception

    ''' <summary>The layout with its title, its group and its first columns (those after them are the same).</summary>
    Protected MustOverride Function Novo_Layout() As Modelo_Relatorio

    Public Sub Adiciona_Situacao()
        Linha_OS.Adiciona_Situacao(Lista_Situacao)
        Situacao_Selecionada = Lista_Situacao(0)
    End Sub

    Public Sub Adiciona_Tipo_OS()
        Linha_OS.Adiciona_Tipo_OS(Lista_Tipo_OS)
        Tipo_OS_Selecionado = Lista_Tipo_OS(0)
    End Sub

    ''' <summary>Opening dates required; a finalization period needs both dates, the final not before the initial.</summary>
    Public Overridable Sub Validar()
        Validar_Periodo()
        If Data_Inicial_Conclusao.HasValue AndAlso Not Data_Final_Conclusao.HasValue Then Throw Erro_Conclusao(True, "Informe a data final de conclusão.")
        If Data_Final_Conclusao.HasValue AndAlso Not Data_Inicial_Conclusao.HasValue Then Throw Erro_Conclusao(False, "Informe a data inicial de conclusão.")
        If Data_Final_Conclusao < Data_Inicial_Conclusao Then Throw Erro_Conclusao(True, "A data final de conclusão não pode ser anterior à data inicial.")
    End Sub

    ''' <summary>The orders of the filters (Lista); Pesquisa_Concluida follows (with the error, if any).</summary>
    Protected Sub Pesquisar()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Lista = Linha_OS.Filtrar(Linha_OS.Ler(Chave_Filtro(Detalhe_Filial), Data_Inicial.Value, Data_Final.Value, Chave_Filtro(Detalhe_Cliente),
                                                  If(Filtro_Tecnico Is Nothing, 0, Chave_Filtro(Filtro_Tecnico))),
                                     If(Situacao_Selecionada Is Nothing, Nothing, CStr(Situacao_Selecionada.Valor)),
                                     If(Tipo_OS_Selecionado Is Nothing, Nothing, CStr(Tipo_OS_Selecionado.Valor)), Data_Inicial_Conclusao, Data_Final_Conclusao).
                    OrderBy(Function(L) Grupo(L)).ToList()
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Lista.Count, Lista, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the orders read under their group.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout = Novo_Layout()
        Layout.Coluna("Situacao", "Situação").Coluna("Entregue_Data", "Finalização", "dd/MM/yyyy").Coluna("Total", "Total", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        If Data_Inicial_Conclusao.HasValue Then Layout.Filtro("Finalização", Data_Inicial_Conclusao.Value.ToString("dd/MM/yyyy") & " a " & Data_Final_Conclusao.Value.ToString("dd/MM/yyyy"))
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        If Filtro_Tecnico IsNot Nothing Then Layout.Filtro("Técnico", Filtro_Tecnico.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
        If Situacao_Selecionada IsNot Nothing Then Layout.Filtro("Situação", Situacao_Selecionada.Nome)
        If Tipo_OS_Selecionado IsNot Nothing Then Layout.Filtro("Tipo", Tipo_OS_Selecionado.Nome)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class

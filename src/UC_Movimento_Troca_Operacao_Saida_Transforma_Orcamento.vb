' Subclass of the exit operation change screen for choosing a new operation: the constructor
' relabels the title and button and sets Nova_Operacao, and the filter override narrows which
' operations are listed.
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Funcoes.Animacoes
Imports S9_Classes.Classe_Titulo
Imports S9_Excecao.Excecoes
Imports S9_Classes.Classe_Campos_DataGrid
Imports JaltaRio_Classe_Dados.JaltaRioClasse_Dados
Imports S9_Funcoes
Imports JaltaRio_Funcoes

Public Class UC_Movimento_Troca_Operacao_Saida_Transforma_Orcamento
    Inherits UC_Movimento_Troca_Operacao_Saida

    Public Sub New(Tela_Pai As ITela_Movimento)

        MyBase.New(Tela_Pai)

        Cab_Nome.Text = "Nova Operação"

        B_Trocar.Content = "Selecionar"

        Nova_Operacao = True

    End Sub

#Region "Query"

    ''' <summary>
    ''' Keeps operations whose Ordem is above zero, whose Tipo is one of three exit operation codes
    ''' and whose Entrada_Saida equals the current movement's; the codes are turned into strings
    ''' before the lambda so they compare with the string fields.
    ''' </summary>
    Protected Overrides Function Monta_Filtro_Detalhe_Operacao() As Expressions.Expression(Of Func(Of S9_Classe_Dados.Operacoes, Boolean))

        Dim TiposOperacao As String() = {Ler_Codigo(Enumerador.Operacao_Saida.Vendas_Exterior).ToString(),
                                         Ler_Codigo(Enumerador.Operacao_Saida.Entrega_Futura).ToString(),
                                         Ler_Codigo(Enumerador.Operacao_Saida.Industrializacao).ToString()}

        Dim EntradaSaida As String = CStr(Ler_Codigo(Controlador_Movimento.Entrada_Saida_Enum))

        Return Function(F) F.Ordem > 0 And TiposOperacao.Contains(F.Tipo) And F.Entrada_Saida = EntradaSaida

    End Function

#End Region

    Private Sub UC_Movimento_Troca_Operacao_Saida_Transforma_Orcamento_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' B_Voltar is made visible once the control has loaded.
        Visibilidade.SetVisibilidade_Atual(B_Voltar, Visibility.Visible)

    End Sub

End Class

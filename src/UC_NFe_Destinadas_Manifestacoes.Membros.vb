Imports System.Linq.Expressions
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador.Movimento.NFe
Imports S9_Classe_Dados

Partial Public Class UC_NFe_Destinadas_Manifestacoes

    ''' <summary>The manifestation situations offered to search by, the first chosen.</summary>
    Private Sub Situacoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If Sit_Manifestacao.Items.Count > 0 Then Exit Sub
        For Each Situacao As Situacao_Manifestacao_Consulta In [Enum].GetValues(GetType(Situacao_Manifestacao_Consulta))
            Sit_Manifestacao.Items.Add(New JaltaRioClasseItem_Dados(Situacao, Ex_Enumeradores.Ler_Nome(Situacao)))
        Next
        Sit_Manifestacao.SelectedIndex = 0
    End Sub

    ''' <summary>The notes issued in the period (each end when given) whose manifestation is in the situation Situacao.</summary>
    Private Shared Function Criterios_Cabeçalho(Data_Inicial As Date?, Data_Final As Date?, Situacao As Integer) As Expression(Of Func(Of NFe_Destinadas_Notas, Boolean))
        Dim Inicio = If(Data_Inicial, Date.MinValue).Date
        Dim Fim = If(Data_Final.HasValue, Data_Final.Value.Date.AddDays(1), Date.MaxValue)
        Dim Codigo = Situacao.ToString()
        Return Function(D) D.Codigo_Situacao_Manifestacao = Codigo AndAlso (Not Data_Inicial.HasValue OrElse D.Data_Emissao_ISTR >= Inicio) AndAlso
                           (Not Data_Final.HasValue OrElse D.Data_Emissao_ISTR < Fim)
    End Function

    ''' <summary>The documents that are NF-e (model 55 in their key), the only ones this list manifests.</summary>
    Private Shared Function Criterios_Itens() As Expression(Of Func(Of NFe_Destinadas_Notas, Boolean))
        Return Function(D) D.Chave_NFe.Substring(20, 2) = "55"
    End Function

End Class

Imports System.Collections.ObjectModel
Imports S9_Classe_Dados

''' <summary>Skipping the step of the accounts chosen: the steps of their group that follow it, and the skip recorded with its history.</summary>
Public Class Classe_Cobranca_Manutencao_Pular_Passo
    Inherits Classe_Cobranca_Manutencao_Passo_Basico

    Private _Lista_Passos_Cobranca As New ObservableCollection(Of Grupos_Passos_Cobranca_Itens)

    Public Sub New(Controlador As Classe_Cobranca_Manutencao)
        MyBase.New(Controlador)
    End Sub

    ''' <summary>The steps of the group after the step chosen.</summary>
    Public Property Lista_Passos_Cobranca As ObservableCollection(Of Grupos_Passos_Cobranca_Itens)
        Get
            Return _Lista_Passos_Cobranca
        End Get
        Set(value As ObservableCollection(Of Grupos_Passos_Cobranca_Itens))
            SetProperty(_Lista_Passos_Cobranca, value)
        End Set
    End Property

    ''' <summary>Reads the steps of the group that follow the step chosen into Lista_Passos_Cobranca.</summary>
    Public Function Preencher_Passos_Cobranca() As Task
        Dim Passo = Controlador.Passo_Selecionado
        If Passo Is Nothing Then
            Lista_Passos_Cobranca = New ObservableCollection(Of Grupos_Passos_Cobranca_Itens)
            Return Task.CompletedTask
        End If
        Dim Ordem_Item = Passo.Ordem_Grupo_Item
        Return Task.Run(Sub()
                            Using Contexto = Classe_Cobranca_Manutencao.Conectar()
                                Dim Atual = Contexto.Set(Of Grupos_Passos_Cobranca_Itens)().AsNoTracking().FirstOrDefault(Function(I) I.Ordem = Ordem_Item)
                                If Atual Is Nothing Then
                                    Lista_Passos_Cobranca = New ObservableCollection(Of Grupos_Passos_Cobranca_Itens)
                                    Exit Sub
                                End If
                                Dim Grupo = Atual.Ordem_Grupo, Sequencia = Atual.Sequencia
                                Lista_Passos_Cobranca = New ObservableCollection(Of Grupos_Passos_Cobranca_Itens)(
                                    Contexto.Set(Of Grupos_Passos_Cobranca_Itens)().AsNoTracking().Where(Function(I) I.Ordem_Grupo = Grupo AndAlso I.Sequencia > Sequencia).
                                    OrderBy(Function(I) I.Sequencia).ToList())
                            End Using
                        End Sub)
    End Function

    ''' <summary>Records the step as skipped (history required) and opens the next one.</summary>
    Public Function Pular() As Task
        Validar_Historico()
        Return Concluir()
    End Function

End Class

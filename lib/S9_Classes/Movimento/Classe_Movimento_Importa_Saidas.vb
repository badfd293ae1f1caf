Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Imports the exit movements exported to a folder (Classe_Movimento_Exporta_Saidas; Arquivo_Saida, one XML file of rows
''' per movement): Prosseguir reads the files of Caminho_Importacao into Lista for the screen to show, Cancelar_Prosseguir
''' drops them, and Importar writes each into the database as a new movement with its search row, items and payment
''' records (Mensagem_Processo tells which).
''' </summary>
Public Class Classe_Movimento_Importa_Saidas
    Inherits BindableBase

    Private _Caminho_Importacao As String = ""
    Public Property Caminho_Importacao As String
        Get
            Return _Caminho_Importacao
        End Get
        Set(value As String)
            SetProperty(_Caminho_Importacao, value)
        End Set
    End Property

    Private _Mensagem_Processo As String = ""
    Public Property Mensagem_Processo As String
        Get
            Return _Mensagem_Processo
        End Get
        Set(value As String)
            SetProperty(_Mensagem_Processo, value)
        End Set
    End Property

    ''' <summary>The exits read by Prosseguir, to be imported.</summary>
    Public ReadOnly Property Lista As New ObservableCollection(Of Arquivo_Saida)

    ''' <summary>Reads the exits of the folder's files into Lista (off the screen's thread); none when no folder is chosen.</summary>
    Public Async Function Prosseguir() As Task
        Dim Pasta = Caminho_Importacao
        Lista.Clear()
        If String.IsNullOrWhiteSpace(Pasta) OrElse Not IO.Directory.Exists(Pasta) Then Exit Function
        Dim Arquivos = Await Task.Run(Function() Arquivo_Saida.Ler_Pasta(Pasta))
        For Each Arquivo In Arquivos
            Lista.Add(Arquivo)
        Next
    End Function

    ''' <summary>Drops the exits read by Prosseguir.</summary>
    Public Sub Cancelar_Prosseguir()
        Lista.Clear()
    End Sub

    ''' <summary>Writes the exits of Lista into the database (off the screen's thread), then empties the list.</summary>
    Public Async Function Importar() As Task
        Dim Arquivos = Lista.ToList()
        Await Task.Run(Sub()
                           For I = 0 To Arquivos.Count - 1
                               Mensagem_Processo = "Importando a saída " & Arquivos(I).Movimento.Sequencia & " (" & (I + 1) & " de " & Arquivos.Count & ")..."
                               Gravar(Arquivos(I))
                           Next
                       End Sub)
        Mensagem_Processo = ""
        Lista.Clear()
    End Function

    ''' <summary>The movement first (its new key), then its rows under that key, in one transaction.</summary>
    Private Shared Sub Gravar(Arquivo As Arquivo_Saida)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Using Transacao = Contexto.Database.BeginTransaction()
                Arquivo.Movimento.Ordem = 0
                Contexto.Set(Of Movimento)().Add(Arquivo.Movimento)
                Contexto.SaveChanges()
                Dim Ordem = Arquivo.Movimento.Ordem
                If Arquivo.Pesquisa IsNot Nothing Then
                    Arquivo.Pesquisa.Ordem = Ordem
                    Arquivo.Pesquisa.Ordem_Movimento = Ordem
                    Contexto.Set(Of View_Movimento_Pesquisa)().Add(Arquivo.Pesquisa)
                End If
                For Each Item In Arquivo.Itens
                    Item.Ordem = 0
                    Item.Ordem_Movimento = Ordem
                    Contexto.Set(Of View_Movimento_Prod_Serv)().Add(Item)
                Next
                For Each Recebimento In Arquivo.Recebimentos
                    Recebimento.Ordem = 0
                    Recebimento.Ordem_Movimento = Ordem
                    Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().Add(Recebimento)
                Next
                Contexto.SaveChanges()
                Transacao.Commit()
            End Using
        End Using
    End Sub

End Class

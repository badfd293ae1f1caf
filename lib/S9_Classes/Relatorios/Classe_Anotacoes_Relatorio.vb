Imports S9_Ambiente
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados

''' <summary>
''' The print of one note (Anotacoes) from the notes screen: its title, date and text. Pesquisa_Anotacoes reads it
''' and raises Pesquisa_Concluida; Abrir_Relatorio prints it.
''' </summary>
Public Class Classe_Anotacoes_Relatorio

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    ''' <summary>The note read (one line).</summary>
    Public Property Linhas As New List(Of Anotacoes)

    ''' <summary>Reads the note of key Ordem; Pesquisa_Concluida tells the end (or the error, or that there is no such note).</summary>
    Public Sub Pesquisa_Anotacoes(Ordem As Integer)
        Dim Erro As Exception = Nothing
        Try
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Linhas = Contexto.Set(Of Anotacoes)().AsNoTracking().Where(Function(A) A.Ordem = Ordem).ToList()
            End Using
            If Linhas.Count = 0 Then Erro = New InvalidOperationException("Grave a anotação antes de imprimi-la.")
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the note read.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Anotação")
        Layout.Coluna("Data_Cadastro", "Data", "dd/MM/yyyy").Coluna("Titulo", "Título").Coluna("Descricao", "Anotação")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class

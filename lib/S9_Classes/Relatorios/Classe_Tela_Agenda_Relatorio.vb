Imports S9_Ambiente
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados

''' <summary>
''' The card of one entry of the contacts agenda, printed from the agenda screen: the entry (name, address, phone,
''' e-mail, site, birthday, notes) with its contacts. Pesquisar_Agenda reads it and raises Pesquisa_Concluida;
''' Abrir_Relatorio_Agenda prints it.
''' </summary>
Public Class Classe_Tela_Agenda_Relatorio

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    ''' <summary>The entry read (one line) and its contacts.</summary>
    Public Property Linhas As New List(Of Agenda)
    Public Property Contatos As New List(Of Agenda_Contatos)

    ''' <summary>Reads the entry of key Ordem and its contacts; Pesquisa_Concluida tells the end (or the error, or that there is no such entry).</summary>
    Public Sub Pesquisar_Agenda(Ordem As Long)
        Dim Erro As Exception = Nothing
        Try
            Dim Chave = CInt(Ordem)
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Linhas = Contexto.Set(Of Agenda)().AsNoTracking().Where(Function(A) A.Ordem = Chave).ToList()
                Contatos = Contexto.Set(Of Agenda_Contatos)().AsNoTracking().Where(Function(C) C.Ordem_Agenda = Chave).OrderBy(Function(C) C.Nome_Contato).ToList()
            End Using
            If Linhas.Count = 0 Then Erro = New InvalidOperationException("Grave o contato da agenda antes de imprimi-lo.")
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the entry read, its contacts listed in the heading.</summary>
    Public Sub Abrir_Relatorio_Agenda()
        Dim Layout As New Modelo_Relatorio("Agenda")
        Layout.Coluna("Nome", "Nome").Coluna("Endereco", "Endereço").Coluna("Bairro", "Bairro").Coluna("Cidade", "Cidade").Coluna("UF", "UF").
            Coluna("CEP", "CEP").Coluna("Telefone", "Telefone").Coluna("Email", "E-mail").Coluna("Internet", "Internet").
            Coluna("Nascimento", "Nascimento", "dd/MM/yyyy").Coluna("Obs", "Observações")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        For Each Contato In Contatos
            Layout.Cabecalho.Add(New Campo_Relatorio("Contato") With {
                .Text = String.Join(" - ", {Contato.Nome_Contato, Contato.Telefone, Contato.Email}.Where(Function(T) Not String.IsNullOrWhiteSpace(T)))})
        Next
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class

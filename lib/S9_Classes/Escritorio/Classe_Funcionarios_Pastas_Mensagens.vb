Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' An employee's own message folders (table Funcionarios_Pastas_Mensagens), listed by name under "Minhas Pastas". The
''' copies of the messages keep their folder's name, so renaming a folder moves its copies along and deleting it sends
''' them to the trash. A folder needs a name that is not a basic folder's nor another of his folders'.
''' </summary>
Public Class Classe_Funcionarios_Pastas_Mensagens
    Inherits S9Classe_Dados(Of Funcionarios_Pastas_Mensagens)

    ''' <summary>The most folders an employee keeps.</summary>
    Public Const Limite_Pastas As Integer = 100

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        Ordem_Funcionario = Ordem_Usuario_Atual()
    End Sub

    ''' <summary>The employee whose folders are listed and kept (the user, unless another one is chosen).</summary>
    Public Property Ordem_Funcionario As Integer

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Funcionario = Ordem_Funcionario
        Return Contexto_Pesquisa.Set(Of Funcionarios_Pastas_Mensagens)().Where(Function(P) P.Ordem_Funcionario = Funcionario).OrderBy(Function(P) P.Nome)
    End Function

    ''' <summary>Lists the employee's folders; Atualizar reads them again as stored (changed elsewhere).</summary>
    Public Sub Pesquisar_Pasta_Mensagem(Atualizar As Boolean)
        If Atualizar Then
            Executa_Pesquisa(Nothing, 1, Atualizar:=True)
        Else
            Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1)
        End If
        ' The user's folders are those the messages screen offers to move a message to.
        If Ordem_Funcionario = Ordem_Usuario_Atual() AndAlso Lista IsNot Nothing Then
            S9_Funcoes.Funcoes.Lista_Pastas_Disponiveis.Clear()
            For Each Pasta As Funcionarios_Pastas_Mensagens In Lista
                S9_Funcoes.Funcoes.Lista_Pastas_Disponiveis.Add(Pasta)
            Next
        End If
    End Sub

    Public Sub Pesquisar_Pastas()
        Pesquisar_Pasta_Mensagem(True)
    End Sub

    ''' <summary>Whether the employee may still make a folder (he keeps fewer than Limite_Pastas).</summary>
    Public Function Verifica_Limite_Pastas(Ordem_Funcionario As Integer) As Boolean
        Return Contexto_Lista.Set(Of Funcionarios_Pastas_Mensagens)().Count(Function(P) P.Ordem_Funcionario = Ordem_Funcionario) < Limite_Pastas
    End Function

    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ordem_Funcionario = Ordem_Funcionario
        Linha.Nome = ""
    End Sub

    ''' <summary>The names no folder of an employee may take: the basic folders and the tree's root.</summary>
    Public Shared Function Nome_Reservado(Nome As String) As Boolean
        Dim Reservados = [Enum].GetValues(GetType(Classe_Mensagens.Pastas_Basicas_Mensagem)).Cast(Of Classe_Mensagens.Pastas_Basicas_Mensagem)().
            Select(Function(P) Classe_Mensagens.Nome_Pasta(P)).Concat({"Minhas Pastas"})
        Return Reservados.Any(Function(R) String.Equals(R, If(Nome, "").Trim(), StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' The name under which the screen reads a refused folder name: "Nome da Pasta" (the messages' folder panels, which
    ''' read a reserved or repeated name as Campo_Incorreto) or "Nome" (the folders maintenance, which reads every refusal
    ''' of the name as Campo_Obrigatorio_Branco).
    ''' </summary>
    Public Property Campo_Nome As String = "Nome da Pasta"

    Private Function Nome_Recusado(Mensagem As String) As Exception
        If Campo_Nome = "Nome" Then Return New Campo_Obrigatorio_Branco(Campo_Nome, Mensagem)
        Return New Campo_Incorreto(Campo_Nome, Mensagem)
    End Function

    ''' <summary>Writes the folder (a renamed folder's messages keep being in it); refused without a name, with a reserved one or one he already has.</summary>
    Public Overrides Sub Gravar_Linha()
        Dim Nome = If(Linha.Nome, "").Trim()
        If Nome = "" Then Throw New Campo_Obrigatorio_Branco(Campo_Nome, "Informe o nome da pasta.")
        If Nome_Reservado(Nome) Then Throw Nome_Recusado("O nome '" & Nome & "' é de uma pasta do sistema.")
        Dim Funcionario = Linha.Ordem_Funcionario, Ordem = Linha.Ordem
        If Contexto_Linha.Set(Of Funcionarios_Pastas_Mensagens)().Any(Function(P) P.Ordem_Funcionario = Funcionario AndAlso P.Nome = Nome AndAlso P.Ordem <> Ordem) Then
            Throw Nome_Recusado("Já existe uma pasta com o nome '" & Nome & "'.")
        End If
        If Ordem <> 0 Then
            Dim Nome_Anterior = Contexto_Linha.Set(Of Funcionarios_Pastas_Mensagens)().AsNoTracking().Where(Function(P) P.Ordem = Ordem).Select(Function(P) P.Nome).FirstOrDefault()
            If Nome_Anterior IsNot Nothing AndAlso Nome_Anterior <> Nome Then Mover_Copias(Funcionario, Nome_Anterior, Nome)
        End If
        Linha.Nome = Nome
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Deletes the folder; with Possui_Mensagens its messages go to the trash first.</summary>
    Public Sub Deletar_Linha(Pasta As Funcionarios_Pastas_Mensagens, Optional Possui_Mensagens As Boolean = True)
        If Pasta Is Nothing Then Exit Sub
        If Possui_Mensagens Then Mover_Copias(Pasta.Ordem_Funcionario, Pasta.Nome, Classe_Mensagens.Nome_Pasta(Classe_Mensagens.Pastas_Basicas_Mensagem.Lixeira))
        If Acha1(Pasta.Ordem, Novo_Contexto:=True) Then Apagar_Linha()
    End Sub

    ''' <summary>Moves the employee's copies of messages from one folder to another.</summary>
    Private Sub Mover_Copias(Funcionario As Integer, De As String, Para As String)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID, False)
            For Each Copia In Contexto.Set(Of View_Mensagens_Funcionarios)().Where(Function(C) C.Ordem_Funcionario = Funcionario AndAlso C.Pasta = De).ToList()
                Copia.Pasta = Para
            Next
            Contexto.SaveChanges()
        End Using
    End Sub

End Class

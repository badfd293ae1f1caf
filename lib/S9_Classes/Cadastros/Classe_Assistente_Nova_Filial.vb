Imports System.Reflection
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The new branch wizard: a new branch (Linha: code and name) takes the settings of a branch of origin, or, when a
''' branch to copy into is chosen (Detalhe_Filial_Copiar), that branch takes the settings of the origin. The settings
''' are every field of the branch row but its key, code and name. Iniciar_Operacao_Assistente_Filial does it on a
''' worker thread and raises Concluiu_Operacao (with the error, if any) on the screen's thread.
''' </summary>
Public Class Classe_Assistente_Nova_Filial
    Inherits S9Classe_Dados(Of Filiais)

    ''' <summary>The wizard ended; Excecao is Nothing when it did its work.</summary>
    Public Event Concluiu_Operacao(Excecao As Exception)

    Private Shared ReadOnly Campos_Proprios As String() = {"Ordem", "Codigo", "Nome"}

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Nova_Linha()
    End Sub

    ''' <summary>The branch whose settings are taken.</summary>
    Public ReadOnly Property Detalhe_Filial_Origem As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The existing branch that takes the settings (none: a new branch is made).</summary>
    Public ReadOnly Property Detalhe_Filial_Copiar As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>0 (Tipo_Assistente_Nova_Filial.Padrao) while a new branch is made; 1 when an existing branch is chosen to copy into.</summary>
    Public ReadOnly Property Tipo_Assistente_Nova_Filial As Integer
        Get
            Return If(Ordem_De(Detalhe_Filial_Copiar) = 0, CInt(Enumerador.Tipo_Assistente_Nova_Filial.Padrao), 1)
        End Get
    End Property

    Private Shared Function Ordem_De(Detalhe As Detalhes_Sub_Tabela(Of Filiais)) As Integer
        Return CInt(Val(If(Detalhe.Valor_Salvar, 0)))
    End Function

    ''' <summary>Gives the new branch the next free code of Campo up to Maximo (branch codes are unique among all branches).</summary>
    Public Sub Proximo_Codigo(Maximo As Long, Campo As String, Por_Filial As Boolean, Optional Ordem_Filial As Integer = 0, Optional Campo_Filial As String = "")
        Dim Codigo As Long
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Codigo = Proximo_Codigo_Tabela.Calcular(Contexto, "Filiais", Maximo, Campo, False, 0, "", "")
        End Using
        If Codigo = 0 Then Throw New Campo_Incorreto("Código", "Não há código livre até " & Maximo & ".")
        Linha.Codigo = Codigo.ToString()
        Envia_Propriedade_Alterada("Linha")
    End Sub

    ''' <summary>Shows the branch of code Codigo when there is one; otherwise the new branch keeps that code.</summary>
    Public Overloads Function Acha1(Codigo As Integer) As Boolean
        Dim Texto = Codigo.ToString()
        If Acha1(Function(F) F.Codigo = Texto, Nothing, True) Then Return True
        Nova_Linha()
        Linha.Codigo = Texto
        Envia_Propriedade_Alterada("Linha")
        Return False
    End Function

    ''' <summary>Starts over: a new branch, no branch chosen.</summary>
    Public Sub Limpar_Dados()
        Nova_Linha()
        For Each Detalhe In {Detalhe_Filial_Origem, Detalhe_Filial_Copiar}
            Detalhe.Valor_Salvar = Nothing
            Detalhe.Valor_Chave = Nothing
            Detalhe.Valor_Detalhe = ""
        Next
    End Sub

    ''' <summary>Makes the new branch, or copies into the chosen one, on a worker thread; then raises Concluiu_Operacao.</summary>
    Public Async Sub Iniciar_Operacao_Assistente_Filial()
        Dim Tela = Windows.Threading.Dispatcher.CurrentDispatcher
        Dim Erro As Exception = Nothing
        Dim Origem = Ordem_De(Detalhe_Filial_Origem), Destino = Ordem_De(Detalhe_Filial_Copiar)
        Dim Codigo = If(Linha.Codigo, "").Trim(), Nome = If(Linha.Nome, "").Trim()
        Try
            Await Task.Run(Sub() Executar(Origem, Destino, Codigo, Nome))
            If Destino = 0 Then Acha1(CInt(Val(Codigo)))
        Catch ex As Exception
            Erro = ex
        End Try
        Tela.Invoke(Sub() RaiseEvent Concluiu_Operacao(Erro))
    End Sub

    ''' <summary>
    ''' Destino 0: a new branch of code Codigo and name Nome with the settings of Origem; otherwise the settings of
    ''' Origem are written into Destino. Throws Campo_Obrigatorio_Branco for what is missing and Campo_Incorreto
    ''' ("Codigo Exist.") when the new code is taken.
    ''' </summary>
    Public Sub Executar(Origem As Integer, Destino As Integer, Codigo As String, Nome As String)
        If Origem = 0 Then Throw New Campo_Obrigatorio_Branco("Filial de Origem", "Informe a filial de origem das configurações.")
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Tabela = Contexto.Set(Of Filiais)()
            Dim Filial_Origem = Tabela.AsNoTracking().FirstOrDefault(Function(F) F.Ordem = Origem)
            If Filial_Origem Is Nothing Then Throw New Campo_Obrigatorio_Branco("Filial de Origem", "A filial de origem não foi encontrada.")
            Dim Alvo As Filiais
            If Destino = 0 Then
                If Codigo = "" Then Throw New Campo_Obrigatorio_Branco("Código")
                If Nome = "" Then Throw New Campo_Obrigatorio_Branco("Nome")
                If Tabela.Any(Function(F) F.Codigo = Codigo) Then Throw New Campo_Incorreto("Codigo Exist.", "Já existe uma filial com o código " & Codigo & ".")
                Alvo = New Filiais
                Copiar_Configuracoes(Filial_Origem, Alvo)
                Alvo.Codigo = Codigo
                Alvo.Nome = Nome
                Tabela.Add(Alvo)
            Else
                If Destino = Origem Then Throw New Campo_Obrigatorio_Branco("Filial Destino", "Escolha uma filial de destino diferente da de origem.")
                Alvo = Tabela.FirstOrDefault(Function(F) F.Ordem = Destino)
                If Alvo Is Nothing Then Throw New Campo_Obrigatorio_Branco("Filial Destino", "A filial de destino não foi encontrada.")
                Copiar_Configuracoes(Filial_Origem, Alvo)
            End If
            Contexto.SaveChanges()
        End Using
    End Sub

    ''' <summary>Copies every settable field of the branch row but its key, code and name.</summary>
    Public Shared Sub Copiar_Configuracoes(Origem As Filiais, Destino As Filiais)
        For Each Propriedade In GetType(Filiais).GetProperties(BindingFlags.Public Or BindingFlags.Instance)
            If Not Propriedade.CanRead OrElse Not Propriedade.CanWrite OrElse Propriedade.GetIndexParameters().Length > 0 Then Continue For
            If Campos_Proprios.Contains(Propriedade.Name) Then Continue For
            Propriedade.SetValue(Destino, Propriedade.GetValue(Origem, Nothing), Nothing)
        Next
    End Sub

End Class

Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Gerais

''' <summary>
''' The release of a branch (table Liberacao_Filial) and the licences it grants (Liberacao_Filial_Limitacoes): the
''' start validates the current branch's release; the release screen informs a new one.
''' </summary>
Public Class Classe_Liberacao_Por_Filial

    ''' <summary>The controller of the release being informed (this one): the release screen validates its fields.</summary>
    Public ReadOnly Property Controlador As Classe_Liberacao_Por_Filial
        Get
            Return Me
        End Get
    End Property

    ''' <summary>The branch of the release being informed.</summary>
    Public Property Codigo_Filial As String = ""

    ''' <summary>The release code being informed.</summary>
    Public Property Liberacao As String = ""

    ''' <summary>Last day the release being informed holds.</summary>
    Public Property Data_Validade As Date?

    ''' <summary>The licences the release being informed grants.</summary>
    Public Property Limitacoes As New List(Of Liberacao_Filial_Limitacoes)

    ''' <summary>The release read by Carregar_Liberacao (Nothing when the branch has none).</summary>
    Public Property Liberacao_Carregada As Liberacao_Filial

    Private _Copia_Limitacoes As New List(Of Liberacao_Filial_Limitacoes)

    Private Shared Function Conectar() As S9DbContext
        Return S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Function

    Private Shared Function Ler_Liberacao(Codigo_Filial As String) As Liberacao_Filial
        Using Contexto = Conectar()
            Return Contexto.Set(Of Liberacao_Filial)().Where(Function(L) L.Codigo_Filial = Codigo_Filial).
                OrderByDescending(Function(L) L.Ordem).FirstOrDefault()
        End Using
    End Function

    ''' <summary>Raises Liberacao_InvalidaException when the branch has no valid release.</summary>
    Public Sub Validar_Liberacao(Codigo_Filial As String)
        Validar_Consistencia(Ler_Liberacao(Codigo_Filial))
    End Sub

    ''' <summary>Reads the branch's release and its licences; the release screen starts from them.</summary>
    Public Sub Carregar_Liberacao(Codigo_Filial As String)
        Liberacao_Carregada = Ler_Liberacao(Codigo_Filial)
        Me.Codigo_Filial = Codigo_Filial
        Liberacao = If(Liberacao_Carregada?.Liberacao, "")
        Data_Validade = Liberacao_Carregada?.Data_Validade
        Dim Ordem = If(Liberacao_Carregada?.Ordem, 0)
        Using Contexto = Conectar()
            Limitacoes = Contexto.Set(Of Liberacao_Filial_Limitacoes)().Where(Function(L) L.Ordem_Liberacao_Filial = Ordem).ToList()
        End Using
    End Sub

    ''' <summary>
    ''' Raises Liberacao_InvalidaException unless the release exists, holds today and its code is confirmed for the
    ''' branch (by the licence server, Servidor_Licencas).
    ''' </summary>
    Public Sub Validar_Consistencia(Liberacao As Liberacao_Filial)
        If Liberacao Is Nothing Then Throw New Liberacao_InvalidaException("A filial não possui liberação.")
        If Liberacao.Data_Validade.HasValue AndAlso Liberacao.Data_Validade.Value.Date < Date.Today Then
            Throw New Liberacao_InvalidaException("A liberação da filial expirou em " & Liberacao.Data_Validade.Value.ToShortDateString() & ".")
        End If
        If Not Servidor_Licencas.Confirmar(Liberacao.Codigo_Filial, Ambiente.Sistema.Nome_Empresa, Liberacao.Liberacao) Then
            Throw New Liberacao_InvalidaException("A liberação da filial é inválida.")
        End If
    End Sub

    ''' <summary>Saves the release being informed with its licences, after checking it (Campo_Obrigatorio_Branco / Campo_Incorreto name the field).</summary>
    Public Async Function Gravar_Liberacao_Carregada() As Task
        If String.IsNullOrWhiteSpace(Liberacao) Then Throw New Validacao.Campo_Obrigatorio_Branco("Liberação 2")
        If Not Data_Validade.HasValue Then Throw New Validacao.Campo_Obrigatorio_Branco("Data Validade")
        Dim Nova As New Liberacao_Filial With {.Codigo_Filial = Codigo_Filial, .Liberacao = Liberacao, .Data_Validade = Data_Validade}
        Try
            Validar_Consistencia(Nova)
        Catch ex As Liberacao_InvalidaException
            Throw New Validacao.Campo_Incorreto("Liberação 4", ex.Message)
        End Try
        Await Task.Run(Sub() Gravar(Nova))
        Liberacao_Carregada = Nova
    End Function

    Private Sub Gravar(Nova As Liberacao_Filial)
        Using Contexto = Conectar()
            Contexto.Set(Of Liberacao_Filial)().Add(Nova)
            Contexto.SaveChanges()
            Dim Ordem = Nova.Ordem
            Contexto.Set(Of Liberacao_Filial_Limitacoes)().RemoveRange(Contexto.Set(Of Liberacao_Filial_Limitacoes)().Where(Function(L) L.Ordem_Liberacao_Filial = Ordem))
            For Each Limitacao In Limitacoes
                Limitacao.Ordem_Liberacao_Filial = Ordem
                Contexto.Set(Of Liberacao_Filial_Limitacoes)().Add(Limitacao)
            Next
            Contexto.SaveChanges()
        End Using
    End Sub

#Region "Edição na tela"

    ''' <summary>Keeps a copy of the licences of the release being informed, which Inserir_Lista puts back.</summary>
    Public Sub Criar_BackUp()
        _Copia_Limitacoes = New List(Of Liberacao_Filial_Limitacoes)(Limitacoes)
    End Sub

    ''' <summary>
    ''' Whether the object's properties (Propriedades: Todas_As_Propriedades or names separated by commas; Ignorar:
    ''' names left out) that hold text or dates are filled.
    ''' </summary>
    Public Function Validar_Controlador(Objeto As Object, Propriedades As String, Ignorar As String()) As Boolean
        Dim Nomes = If(Propriedades = Todas_As_Propriedades, Nothing, Propriedades.Split(","c).Select(Function(N) N.Trim()).ToList())
        For Each Propriedade In Objeto.GetType().GetProperties()
            If Ignorar IsNot Nothing AndAlso Ignorar.Contains(Propriedade.Name) Then Continue For
            If Nomes IsNot Nothing AndAlso Not Nomes.Contains(Propriedade.Name) Then Continue For
            Dim Tipo = Propriedade.PropertyType
            If Tipo IsNot GetType(String) AndAlso Tipo IsNot GetType(Date?) Then Continue For
            Dim Valor = Propriedade.GetValue(Objeto)
            If Valor Is Nothing OrElse (TypeOf Valor Is String AndAlso String.IsNullOrWhiteSpace(CStr(Valor))) Then Return False
        Next
        Return True
    End Function

    ''' <summary>Takes the licences out of the release being informed.</summary>
    Public Sub Apagar_Lista(Lista As IList)
        Lista.Clear()
    End Sub

    ''' <summary>Puts the licences kept by Criar_BackUp into the list; a release always grants at least one.</summary>
    Public Sub Inserir_Lista(Lista As IList)
        For Each Limitacao In _Copia_Limitacoes
            Lista.Add(Limitacao)
        Next
        If Lista.Count = 0 Then Lista.Add(New Liberacao_Filial_Limitacoes With {.Quantidade = 1})
    End Sub

#End Region

End Class

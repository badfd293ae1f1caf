Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The permissions of one employee on one screen (rows of Funcionarios_Conf with the employee's Ordem and the
''' screen's name): each permission is named by its ID ("CONFIG_LAYOUT_EMAIL_EDITAR_DOCS") and holds a yes/no, a
''' text or a money value. A superuser has every yes/no permission. The screens' permission classes
''' (Permissoes_Email, Permissoes_Movimento ...) inherit it and name their permissions as properties.
''' </summary>
Public Class Permissoes

    Private ReadOnly _Itens As List(Of Funcionarios_Conf)

    ''' <summary>Reads the employee's permissions of the screen; IDs: only these (all of the screen when none).</summary>
    Public Sub New(Tela As String, Ordem_Funcionario As Integer, ParamArray IDs() As String)
        Me.Tela = Tela
        Me.Ordem_Funcionario = Ordem_Funcionario
        If String.IsNullOrEmpty(Tela) OrElse Ordem_Funcionario = 0 Then
            _Itens = New List(Of Funcionarios_Conf)
            Exit Sub
        End If
        Using Contexto As S9DbContext = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, False)
            Dim Consulta = Contexto.Set(Of Funcionarios_Conf)().Where(Function(F) F.Ordem_Funcionario = Ordem_Funcionario AndAlso F.Tela = Tela)
            If IDs IsNot Nothing AndAlso IDs.Length > 0 Then Consulta = Consulta.Where(Function(F) IDs.Contains(F.ID))
            _Itens = Consulta.ToList()
        End Using
        Superusuario = Eh_Superusuario(Ordem_Funcionario)
    End Sub

    ''' <summary>Permissions already read (the ones a supervisor's password screen returns).</summary>
    Public Sub New(Tela As String, Ordem_Funcionario As Integer, Itens As IEnumerable(Of Funcionarios_Conf), Superusuario As Boolean)
        Me.Tela = Tela
        Me.Ordem_Funcionario = Ordem_Funcionario
        Me.Superusuario = Superusuario
        _Itens = If(Itens Is Nothing, New List(Of Funcionarios_Conf), Itens.Where(Function(F) F.Tela = Tela).ToList())
    End Sub

    ''' <summary>The screen's name in the permissions.</summary>
    Public ReadOnly Property Tela As String

    Public ReadOnly Property Ordem_Funcionario As Integer

    Public ReadOnly Property Superusuario As Boolean

    ''' <summary>The permission rows read.</summary>
    Public ReadOnly Property Itens As IList(Of Funcionarios_Conf)
        Get
            Return _Itens
        End Get
    End Property

    ''' <summary>Whether the employee has the yes/no permission ID; a superuser has all of them.</summary>
    Public Overridable Function Valor_Boolean(ID As String) As Boolean
        If Superusuario Then Return True
        Dim Item = Localizar(ID)
        Return Item IsNot Nothing AndAlso Item.Valor_Boolean
    End Function

    ''' <summary>The money value of the permission ID (0 when the employee has none).</summary>
    Public Function Valor_Money(ID As String) As Decimal
        Dim Item = Localizar(ID)
        Return If(Item Is Nothing, 0D, Item.Valor_Money)
    End Function

    ''' <summary>The text value of the permission ID ("" when the employee has none).</summary>
    Public Function Valor(ID As String) As String
        Dim Item = Localizar(ID)
        Return If(Item Is Nothing OrElse Item.Valor Is Nothing, "", Item.Valor)
    End Function

    Public Function Localizar(ID As String) As Funcionarios_Conf
        Return _Itens.FirstOrDefault(Function(F) String.Equals(F.ID, ID, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>Whether the employee is a superuser: the user logged in is read from the environment, another one from the table.</summary>
    Public Shared Function Eh_Superusuario(Ordem_Funcionario As Integer) As Boolean
        Dim Atual As Funcionarios = TryCast(Ambiente.Usuario_Atual.Instancia, Funcionarios)
        If Atual IsNot Nothing AndAlso Atual.Ordem = Ordem_Funcionario Then Return Atual.Superusuario
        Using Contexto As S9DbContext = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, False)
            Return Contexto.Set(Of Funcionarios)().Where(Function(F) F.Ordem = Ordem_Funcionario).Select(Function(F) F.Superusuario).FirstOrDefault()
        End Using
    End Function

End Class

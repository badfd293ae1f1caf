Imports System.Windows.Threading
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Who works on a movement: the employee who opened it first holds it (Movimento.Ordem_Funcionario_Checkout);
''' the others who open it wait in its queue (table Movimento_Checkout, listed by Pesquisar, again
''' every few seconds after Ligar_Timer) until it is closed (Fechou_Movimento) and the first of them
''' may take it (Verifica_Se_Alterou).
''' </summary>
Public Class Classe_Movimento_Checkout
    Inherits S9Classe_Dados(Of Movimento_Checkout)

    Private ReadOnly _Controlador_Movimento As Classe_Movimento
    Private _Timer As DispatcherTimer

    Public Sub New(Controlador_Movimento As Classe_Movimento)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        _Controlador_Movimento = Controlador_Movimento
    End Sub

    ''' <summary>Whether the checkout issues the sale's consumer note itself (the branch issues NFC-e): its ticket is made again when the stock is effected.</summary>
    Public ReadOnly Property Fiscal_Integrado_v2 As Boolean
        Get
            Return Ambiente.Fiscal.Geral.Instancia.Emite_NFCe
        End Get
    End Property

    ''' <summary>Cleared when the screen must not free the movement on closing (it was held by another screen).</summary>
    Public Property Libera_Movimento As Boolean = True

    Private Shared ReadOnly Property Ordem_Usuario As Integer
        Get
            If Ambiente.Usuario_Atual.Instancia Is Nothing Then Return 0
            Return CInt(Ambiente.Usuario_Atual.Instancia.Ordem)
        End Get
    End Property

    Private ReadOnly Property Ordem_Movimento As Integer
        Get
            If _Controlador_Movimento.Linha Is Nothing Then Return 0
            Return _Controlador_Movimento.Linha.Ordem
        End Get
    End Property

    ''' <summary>The queue of the movement, first come first, with each employee.</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem = Ordem_Movimento
        Return Contexto_Pesquisa.Set(Of Movimento_Checkout)().Where(Function(C) C.Ordem_Movimento = Ordem).OrderBy(Function(C) C.Data_Hora).ThenBy(Function(C) C.Ordem)
    End Function

    ''' <summary>Lists the queue of the movement (Pesquisa_Concluida) and shows each waiting employee.</summary>
    Public Overrides Sub Pesquisar()
        MyBase.Pesquisar()
        Dim Fila = Lista.Cast(Of Movimento_Checkout)().ToList()
        Dim Ordens = Fila.Select(Function(C) C.Ordem_Funcionario).Distinct().ToList()
        Dim Funcionarios = Contexto_Lista.Set(Of Funcionarios)().Where(Function(F) Ordens.Contains(F.Ordem)).ToList()
        For Each Item In Fila
            Item.Usuario = Funcionarios.FirstOrDefault(Function(F) F.Ordem = Item.Ordem_Funcionario)
        Next
    End Sub

    ''' <summary>Lists the queue again every five seconds while the queue screen is open.</summary>
    Public Sub Ligar_Timer()
        If _Timer Is Nothing Then
            _Timer = New DispatcherTimer With {.Interval = TimeSpan.FromSeconds(5)}
            AddHandler _Timer.Tick, Sub() Pesquisar()
        End If
        _Timer.Start()
    End Sub

    ''' <summary>Stops listing the queue.</summary>
    Public Sub Desligar_Timer()
        If _Timer IsNot Nothing Then _Timer.Stop()
    End Sub

    ''' <summary>
    ''' Takes the movement when nobody holds it (True), or puts the current employee in its queue when
    ''' another employee does (False). The current employee holding it already (another computer) is False too.
    ''' </summary>
    Public Function Tomar_Movimento(Ordem As Integer) As Boolean
        Dim Usuario = Ordem_Usuario
        If Ordem = 0 OrElse Usuario = 0 Then Return True
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Dim Movimento = Contexto.Set(Of Movimento)().FirstOrDefault(Function(M) M.Ordem = Ordem)
            If Movimento Is Nothing Then Return True
            Dim Fila = Contexto.Set(Of Movimento_Checkout)().Where(Function(C) C.Ordem_Movimento = Ordem).OrderBy(Function(C) C.Data_Hora).ThenBy(Function(C) C.Ordem).ToList()
            Dim Tomou = Pode_Tomar(Movimento.Ordem_Funcionario_Checkout, Fila.Select(Function(C) C.Ordem_Funcionario), Usuario)
            If Tomou Then
                Movimento.Ordem_Funcionario_Checkout = Usuario
                Contexto.Set(Of Movimento_Checkout)().RemoveRange(Fila.Where(Function(C) C.Ordem_Funcionario = Usuario))
            ElseIf Movimento.Ordem_Funcionario_Checkout <> Usuario AndAlso Not Fila.Any(Function(C) C.Ordem_Funcionario = Usuario) Then
                Contexto.Set(Of Movimento_Checkout)().Add(New Movimento_Checkout With {.Ordem_Movimento = Ordem, .Ordem_Funcionario = Usuario, .Data_Hora = Date.Now})
            End If
            Contexto.SaveChanges()
            Return Tomou
        End Using
    End Function

    ''' <summary>
    ''' Whether the employee may take the movement: nobody holds it and nobody waits before him.
    ''' </summary>
    Public Shared Function Pode_Tomar(Ordem_Funcionario_Checkout As Integer, Fila As IEnumerable(Of Integer), Ordem_Funcionario As Integer) As Boolean
        If Ordem_Funcionario_Checkout <> 0 Then Return False
        Dim Primeiro = Fila.FirstOrDefault()
        Return Primeiro = 0 OrElse Primeiro = Ordem_Funcionario
    End Function

    ''' <summary>
    ''' Whether the movement became free for the current employee since he entered the queue, so that
    ''' it is read again (and taken).
    ''' </summary>
    Public Function Verifica_Se_Alterou() As Boolean
        Dim Ordem = Ordem_Movimento
        If Ordem = 0 Then Return False
        Dim Ordem_Checkout As Integer
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Ordem_Checkout = Contexto.Set(Of Movimento)().Where(Function(M) M.Ordem = Ordem).Select(Function(M) M.Ordem_Funcionario_Checkout).FirstOrDefault()
        End Using
        Dim Alterou = Pode_Tomar(Ordem_Checkout, Lista.Cast(Of Movimento_Checkout)().Select(Function(C) C.Ordem_Funcionario), Ordem_Usuario)
        If Alterou Then Desligar_Timer()
        Return Alterou
    End Function

    ''' <summary>Takes the current employee out of the movement's queue (he gave up waiting).</summary>
    Public Sub Remove_Usuario_Da_Lista()
        Desligar_Timer()
        Dim Ordem = Ordem_Movimento
        Dim Usuario = Ordem_Usuario
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Dim Conjunto = Contexto.Set(Of Movimento_Checkout)()
            Conjunto.RemoveRange(Conjunto.Where(Function(C) C.Ordem_Movimento = Ordem AndAlso C.Ordem_Funcionario = Usuario).ToList())
            Contexto.SaveChanges()
        End Using
    End Sub

    ''' <summary>
    ''' The screen closed the movement: it is freed when the current employee held it, unless the screen
    ''' said not to (Libera_Movimento), and he leaves its queue.
    ''' </summary>
    Public Sub Fechou_Movimento(Ordem As Integer)
        Desligar_Timer()
        Dim Liberar = Libera_Movimento
        Libera_Movimento = True
        If Ordem = 0 Then Exit Sub
        Dim Usuario = Ordem_Usuario
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            If Liberar Then
                Dim Movimento = Contexto.Set(Of Movimento)().FirstOrDefault(Function(M) M.Ordem = Ordem)
                If Movimento IsNot Nothing AndAlso Movimento.Ordem_Funcionario_Checkout = Usuario Then Movimento.Ordem_Funcionario_Checkout = 0
            End If
            Dim Conjunto = Contexto.Set(Of Movimento_Checkout)()
            Conjunto.RemoveRange(Conjunto.Where(Function(C) C.Ordem_Movimento = Ordem AndAlso C.Ordem_Funcionario = Usuario).ToList())
            Contexto.SaveChanges()
        End Using
    End Sub

End Class

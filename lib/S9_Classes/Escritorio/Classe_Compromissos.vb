Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The appointments calendar (table View_Compromissos). Each employee's calendar is his own; the employees its
''' permissions list (View_Compromissos_Funcionarios of Ordem_Pai = the calendar's owner) may see it, and change it
''' when their row's Opcional ("Pode alterar") is marked. The list (Lista) holds the appointments of the day
''' Data_Selecionada of the employee Ordem_Funcionario_Selecionado.
''' </summary>
Public Class Classe_Compromissos
    Inherits S9Classe_Dados(Of View_Compromissos)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        Ordem_Funcionario_Selecionado = Ordem_Usuario_Atual()
    End Sub

    ''' <summary>The day shown.</summary>
    Public Property Data_Selecionada As Date = Date.Today

    ''' <summary>The employee whose calendar is shown.</summary>
    Public Property Ordem_Funcionario_Selecionado As Integer

    ''' <summary>With Pesquisa_Grupo_Funcionarios, the calendars of the employees of this group are shown together.</summary>
    Public Property Ordem_Grupo_Selecionado As Integer
    Public Property Pesquisa_Grupo_Funcionarios As Boolean

    ''' <summary>With a grouping chosen (not 0), the calendars of its members are shown together.</summary>
    Public Property Ordem_Agrupamento_Selecionado As Integer

    ''' <summary>The user's groupings of calendars, for the choice.</summary>
    Public ReadOnly Property Lista_Agrupamentos As New ObservableCollection(Of Compromissos_Agrupamento)

    ''' <summary>Reads the user's groupings of calendars.</summary>
    Public Sub Preenche_Lista_Agrupamentos()
        Dim Usuario = Ordem_Usuario_Atual()
        Lista_Agrupamentos.Clear()
        For Each Agrupamento In Contexto_Linha.Set(Of Compromissos_Agrupamento)().AsNoTracking().Where(Function(A) A.Ordem_Funcionario = Usuario).OrderBy(Function(A) A.Nome).ToList()
            Lista_Agrupamentos.Add(Agrupamento)
        Next
    End Sub

    Private _Configuracoes As Classe_Compromissos_Configuracoes

    ''' <summary>The user's calendar settings (the meaning of each colour), read when first asked.</summary>
    Public ReadOnly Property Configuracoes As Classe_Compromissos_Configuracoes
        Get
            If _Configuracoes Is Nothing Then _Configuracoes = New Classe_Compromissos_Configuracoes
            Return _Configuracoes
        End Get
    End Property

    ''' <summary>The user's choice of whether a new appointment is repeated (the editor clears it).</summary>
    Public Property Repetir As Boolean

    ''' <summary>The intervals a new appointment may be repeated at (the editor's choice).</summary>
    Public ReadOnly Property Lista_Intervalos_Repeticao As String()
        Get
            Return Intervalos_Repeticao
        End Get
    End Property
    Private Shared ReadOnly Intervalos_Repeticao As String() = {"Diariamente", "Semanalmente", "Quinzenalmente", "Mensalmente", "Anualmente"}

    ''' <summary>How often a repeated new appointment comes back (one of Lista_Intervalos_Repeticao), and the last day it may.</summary>
    Public Property Intervalo_Repeticao As String
    Public Property Data_Final_Repeticao As Date?

    ''' <summary>The employees a new appointment is also written for (chosen on the editor).</summary>
    Public ReadOnly Property Lista_Funcionarios_Copiar As New ObservableCollection(Of FuncionariosBase)

#Region "Consultas"

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Inicio = Data_Selecionada.Date, Fim = Data_Selecionada.Date.AddDays(1)
        Dim Funcionarios = Funcionarios_Exibidos()
        Return Contexto_Pesquisa.Set(Of View_Compromissos)().
            Where(Function(C) Funcionarios.Contains(C.Ordem_Funcionario) AndAlso C.Hora_Inicial >= Inicio AndAlso C.Hora_Inicial < Fim).
            OrderBy(Function(C) C.Hora_Inicial)
    End Function

    ''' <summary>Lists the appointments of the day (the day shown when none is given).</summary>
    Public Sub Consulta_Compromissos(Optional Data As Date? = Nothing)
        If Data.HasValue Then Data_Selecionada = Data.Value.Date
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Atualizar:=True)
    End Sub

    ''' <summary>Lists today's appointments of the employee.</summary>
    Public Sub Consulta_Compromissos_Dia_Funcionario(Ordem_Funcionario As Integer)
        Ordem_Funcionario_Selecionado = Ordem_Funcionario
        Consulta_Compromissos(Date.Today)
    End Sub

    ''' <summary>How many appointments each day of the period has (Data, Soma), for the month view.</summary>
    Public Function Consulta_Quantidade_Compromissos(Data_Inicial As Date, Data_Final As Date) As IList
        Dim Inicio = Data_Inicial.Date, Fim = Data_Final.Date.AddDays(1)
        Dim Funcionarios = Funcionarios_Exibidos()
        Dim Horas = Contexto_Linha.Set(Of View_Compromissos)().
            Where(Function(C) Funcionarios.Contains(C.Ordem_Funcionario) AndAlso C.Hora_Inicial >= Inicio AndAlso C.Hora_Inicial < Fim).
            Select(Function(C) C.Hora_Inicial).ToList()
        Return Contar_Por_Dia(Horas)
    End Function

    Public Shared Function Contar_Por_Dia(Horas As IEnumerable(Of Date?)) As IList
        Return Horas.Where(Function(H) H.HasValue).GroupBy(Function(H) H.Value.Date).
            Select(Function(G) New With {.Data = G.Key, .Soma = G.Count()}).OrderBy(Function(D) D.Data).ToList()
    End Function

    ''' <summary>The employees whose appointments are shown: the members of the grouping or group chosen, or the selected one.</summary>
    Private Function Funcionarios_Exibidos() As List(Of Integer)
        If Ordem_Agrupamento_Selecionado <> 0 Then
            Dim Agrupamento = Ordem_Agrupamento_Selecionado
            Return Contexto_Linha.Set(Of Compromissos_Agrupamento_Funcionarios)().Where(Function(F) F.Ordem_Agrupamento = Agrupamento).Select(Function(F) F.Ordem_Funcionario).ToList()
        End If
        If Pesquisa_Grupo_Funcionarios AndAlso Ordem_Grupo_Selecionado <> 0 Then
            Dim Grupo = Ordem_Grupo_Selecionado
            Dim Lista = Contexto_Linha.Set(Of Grupos_Funcionarios)().Where(Function(G) G.Ordem = Grupo).Select(Function(G) G.Lista_Funcionarios).FirstOrDefault()
            Return Ordens_Da_Lista(Lista)
        End If
        Return New List(Of Integer) From {Ordem_Funcionario_Selecionado}
    End Function

    ''' <summary>The employee's appointments of today that are due (A_Lembrar) now.</summary>
    Public Function Compromissos_A_Lembrar(Ordem_Funcionario As Integer) As List(Of View_Compromissos)
        Dim Agora = Date.Now, Hoje = Date.Today, Amanha = Date.Today.AddDays(1)
        Dim Do_Dia = Contexto_Lista.Set(Of View_Compromissos)().AsNoTracking().
            Where(Function(C) C.Ordem_Funcionario = Ordem_Funcionario AndAlso C.Hora_Inicial >= Hoje AndAlso C.Hora_Inicial < Amanha).ToList()
        Return A_Lembrar(Do_Dia, Agora)
    End Function

    ''' <summary>The appointments to be reminded of at the time Agora: those that have started and not ended, by start.</summary>
    Public Shared Function A_Lembrar(Compromissos As IEnumerable(Of View_Compromissos), Agora As Date) As List(Of View_Compromissos)
        Return Compromissos.Where(Function(C) C.Hora_Inicial.HasValue AndAlso C.Hora_Inicial.Value <= Agora AndAlso
                                              (Not C.Hora_Final.HasValue OrElse C.Hora_Final.Value > Agora)).
            OrderBy(Function(C) C.Hora_Inicial).ToList()
    End Function

    ''' <summary>The employees' Ordem in a group's list ("3;5;8").</summary>
    Public Shared Function Ordens_Da_Lista(Lista As String) As List(Of Integer)
        Return If(Lista, "").Split({";"c, ","c, " "c}, StringSplitOptions.RemoveEmptyEntries).
            Where(Function(T) IsNumeric(T)).Select(Function(T) CInt(T)).Distinct().ToList()
    End Function

    ''' <summary>The other employees whose calendars the user may change (their permissions list him with Opcional).</summary>
    Public ReadOnly Property Lista_Funcionarios_Alteracao As List(Of Funcionarios)
        Get
            Dim Usuario = Ordem_Usuario_Atual()
            Dim Donos = Contexto_Linha.Set(Of View_Compromissos_Funcionarios)().
                Where(Function(P) P.Ordem_Funcionario = Usuario AndAlso P.Opcional AndAlso P.Ordem_Pai <> Usuario).Select(Function(P) P.Ordem_Pai)
            Return Contexto_Linha.Set(Of Funcionarios)().Where(Function(F) Donos.Contains(F.Ordem) AndAlso Not F.Inativo).OrderBy(Function(F) F.Apelido).ToList()
        End Get
    End Property

#End Region

#Region "Gravação"

    ''' <summary>A new appointment of the employee shown, in the half hour (a slot of the calendar) the clock is in, on the day shown.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ordem_Funcionario = Ordem_Funcionario_Selecionado
        Dim Agora = Date.Now
        Linha.Hora_Inicial = Data_Selecionada.Date.AddMinutes(((Agora.Hour * 60 + Agora.Minute) \ 30) * 30)
        Linha.Hora_Final = Linha.Hora_Inicial.Value.AddMinutes(30)
        Lista_Funcionarios_Copiar.Clear()
        Repetir = False
        Intervalo_Repeticao = Nothing
        Data_Final_Repeticao = Nothing
    End Sub

    ''' <summary>
    ''' Saves the appointment (and, for a new one, a copy for each employee chosen to copy). The subject and both
    ''' hours are required and the end must come after the start. A new one with Repetir is also written on each
    ''' later date of its repetition up to Data_Final_Repeticao (its copies too), all sharing its Ordem as Ordem_Repeticao.
    ''' </summary>
    Public Sub Gravar_Compromisso()
        Validar(Linha)
        Dim Nova = Linha.Ordem = 0
        Dim Datas As New List(Of Date)
        If Nova AndAlso Repetir Then
            Validar_Repeticao(Linha, Intervalo_Repeticao, Data_Final_Repeticao)
            Datas = Datas_Repeticao(Linha.Hora_Inicial.Value, Intervalo_Repeticao, Data_Final_Repeticao.Value)
        End If
        If Nova Then
            Linha.Ordem_Funcionario_Cadastro = Ordem_Usuario_Atual()
            Linha.Data_Cadastro = Date.Now
        End If
        MyBase.Gravar_Linha()
        If Not Nova Then Exit Sub
        If Datas.Count > 0 Then
            Linha.Ordem_Repeticao = Linha.Ordem
            MyBase.Gravar_Linha()
        End If
        Dim Funcionarios = Lista_Funcionarios_Copiar.Where(Function(F) F.Ordem <> Linha.Ordem_Funcionario).Select(Function(F) F.Ordem).ToList()
        If Funcionarios.Count = 0 AndAlso Datas.Count = 0 Then Exit Sub
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID, False)
            Contexto.Set(Of View_Compromissos)().AddRange(Copias(Linha, Funcionarios, Datas))
            Contexto.SaveChanges()
        End Using
        Lista_Funcionarios_Copiar.Clear()
    End Sub

    ''' <summary>
    ''' The appointments written with a new one: itself starting at each of Datas (its length kept), and for each of
    ''' Funcionarios a copy of it and of those.
    ''' </summary>
    Public Shared Function Copias(Compromisso As View_Compromissos, Funcionarios As IEnumerable(Of Integer), Datas As IEnumerable(Of Date)) As List(Of View_Compromissos)
        Dim Inicio = Compromisso.Hora_Inicial.Value
        Dim Duracao = Compromisso.Hora_Final.Value - Inicio
        Dim Lista As New List(Of View_Compromissos)
        For Each Funcionario In {Compromisso.Ordem_Funcionario}.Concat(Funcionarios)
            For Each Comeco In {Inicio}.Concat(Datas)
                If Funcionario = Compromisso.Ordem_Funcionario AndAlso Comeco = Inicio Then Continue For
                Lista.Add(New View_Compromissos With {
                    .Assunto = Compromisso.Assunto, .Descricao = Compromisso.Descricao, .Hora_Inicial = Comeco, .Hora_Final = Comeco + Duracao,
                    .Ordem_Funcionario = Funcionario, .Ordem_Repeticao = Compromisso.Ordem_Repeticao,
                    .Ordem_Funcionario_Cadastro = Compromisso.Ordem_Funcionario_Cadastro, .Data_Cadastro = Compromisso.Data_Cadastro})
            Next
        Next
        Return Lista
    End Function

    ''' <summary>A repetition needs its interval and a last day after the appointment's.</summary>
    Public Shared Sub Validar_Repeticao(Compromisso As View_Compromissos, Intervalo As String, Data_Final As Date?)
        If Not Intervalos_Repeticao.Contains(Intervalo) Then Throw New Campo_Obrigatorio_Branco("Intervalo da Repetição")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final da Repetição")
        If Data_Final.Value.Date <= Compromisso.Hora_Inicial.Value.Date Then
            Throw New Campo_Incorreto("Data Final da Repetição", "A data final da repetição deve ser posterior à data do compromisso.")
        End If
    End Sub

    ''' <summary>The later starts of an appointment repeated from Inicio at Intervalo, up to the day Data_Final.</summary>
    Public Shared Function Datas_Repeticao(Inicio As Date, Intervalo As String, Data_Final As Date) As List(Of Date)
        Dim Datas As New List(Of Date)
        Dim Vez = 1
        Do
            Dim Proxima As Date
            Select Case Intervalo
                Case "Diariamente" : Proxima = Inicio.AddDays(Vez)
                Case "Semanalmente" : Proxima = Inicio.AddDays(7 * Vez)
                Case "Quinzenalmente" : Proxima = Inicio.AddDays(14 * Vez)
                Case "Mensalmente" : Proxima = Inicio.AddMonths(Vez)
                Case Else : Proxima = Inicio.AddYears(Vez)
            End Select
            If Proxima.Date > Data_Final.Date Then Return Datas
            Datas.Add(Proxima)
            Vez += 1
        Loop
    End Function

    ''' <summary>Saves the appointment and gives its subject, description and hours of the day to every appointment of its repetition.</summary>
    Public Sub Gravar_Grupo_Compromissos()
        Gravar_Compromisso()
        If Linha.Ordem_Repeticao = 0 Then Exit Sub
        Dim Repeticao = Linha.Ordem_Repeticao, Ordem = Linha.Ordem
        For Each Outro In Contexto_Linha.Set(Of View_Compromissos)().Where(Function(C) C.Ordem_Repeticao = Repeticao AndAlso C.Ordem <> Ordem).ToList()
            Outro.Assunto = Linha.Assunto
            Outro.Descricao = Linha.Descricao
            Outro.Hora_Inicial_TimeSpan = Linha.Hora_Inicial_TimeSpan
            Outro.Hora_Final_TimeSpan = Linha.Hora_Final_TimeSpan
        Next
        Contexto_Linha.SaveChanges()
    End Sub

    Public Shared Sub Validar(Compromisso As View_Compromissos)
        If String.IsNullOrWhiteSpace(Compromisso.Assunto) Then Throw New Campo_Obrigatorio_Branco("Assunto")
        If Not Compromisso.Hora_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial")
        If Not Compromisso.Hora_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final")
        If Compromisso.Hora_Final.Value <= Compromisso.Hora_Inicial.Value Then
            Throw New Campo_Incorreto("Data", "A hora final deve ser posterior à hora inicial.")
        End If
    End Sub

    ''' <summary>Moves the appointment to another day, keeping its hours.</summary>
    Public Sub Alterar_Data_Compromisso(Ordem As Integer, Nova_Data As Date)
        Alterar(Ordem, Sub(C)
                           Dim Dias = (Nova_Data.Date - C.Hora_Inicial.Value.Date).Days
                           C.Hora_Inicial = C.Hora_Inicial.Value.AddDays(Dias)
                           C.Hora_Final = C.Hora_Final.Value.AddDays(Dias)
                       End Sub)
    End Sub

    ''' <summary>Passes the appointment to another employee's calendar.</summary>
    Public Sub Alterar_Funcionario_Compromisso(Ordem As Integer, Ordem_Funcionario As Integer)
        Alterar(Ordem, Sub(C) C.Ordem_Funcionario = Ordem_Funcionario)
    End Sub

    Private Sub Alterar(Ordem As Integer, Alteracao As Action(Of View_Compromissos))
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID, False)
            Dim Compromisso = Contexto.Set(Of View_Compromissos)().FirstOrDefault(Function(C) C.Ordem = Ordem)
            If Compromisso Is Nothing OrElse Not Compromisso.Hora_Inicial.HasValue OrElse Not Compromisso.Hora_Final.HasValue Then Exit Sub
            Alteracao(Compromisso)
            Contexto.SaveChanges()
        End Using
    End Sub

    ''' <summary>The employees chosen on the editor are added to / removed from the copies of the new appointment.</summary>
    Public Sub Adicionar_Funcionarios_Copiar(Itens As IList)
        For Each Funcionario In Itens.OfType(Of FuncionariosBase)().ToList()
            If Not Lista_Funcionarios_Copiar.Any(Function(F) F.Ordem = Funcionario.Ordem) Then Lista_Funcionarios_Copiar.Add(Funcionario)
        Next
    End Sub

    Public Sub Remover_Funcionarios_Copiar(Itens As IList)
        For Each Funcionario In Itens.OfType(Of FuncionariosBase)().ToList()
            Lista_Funcionarios_Copiar.Remove(Funcionario)
        Next
    End Sub

    ''' <summary>Drops what the editor changed and was not saved.</summary>
    Public Sub Limpa_Contexto_Linha()
        Cancela_Alteracoes()
    End Sub

    ''' <summary>Reads who may see the calendar of the employee shown into the permissions panel.</summary>
    Public Sub Acha_Seguranca_Funcionario(Seguranca As Classe_Escritorio_Seguranca(Of View_Compromissos_Grupos, View_Compromissos_Funcionarios))
        Seguranca.Ordem_Pai = Ordem_Funcionario_Selecionado
        Seguranca.Carregar_Funcionarios()
    End Sub

    Public Sub Acha_Seguranca_Grupo(Seguranca As Classe_Escritorio_Seguranca(Of View_Compromissos_Grupos, View_Compromissos_Funcionarios))
        Seguranca.Ordem_Pai = Ordem_Funcionario_Selecionado
        Seguranca.Carregar_Grupos()
    End Sub

#End Region

End Class

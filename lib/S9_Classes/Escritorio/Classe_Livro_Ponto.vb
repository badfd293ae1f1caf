Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The time book (table Livro_Ponto): one row per employee and day with the times clocked in and
''' out. Tipo "L" clocks the current time in (the employee gives the password), "A" alters the
''' times of a day already clocked.
''' </summary>
Public Class Classe_Livro_Ponto
    Inherits S9Classe_Dados(Of Livro_Ponto)

    ''' <summary>The permissions of the user on the time book, read again by Atualiza_Permissoes_Usuario.</summary>
    Public Class Permissoes_Livro_Ponto

        Public Property Permissoes As New Permissoes("Livro_Ponto", 0)

        Public Sub Atualiza_Permissoes_Usuario()
            Dim Usuario = Ambiente.Usuario_Atual.Instancia
            Permissoes = New Permissoes("Livro_Ponto", If(Usuario Is Nothing, 0, CInt(Usuario.Ordem)))
        End Sub

    End Class

    Public ReadOnly Property Tipo As String
    Public ReadOnly Property Controlador_Permissoes As New Permissoes_Livro_Ponto
    Public ReadOnly Property Detalhe_Funcionario As New Detalhes_Sub_Tabela(Of Funcionarios)(S9DbContext.Conexao, "Codigo", "Apelido", "Ordem")

    ''' <summary>The password the employee typed (to clock in).</summary>
    Public Property Senha As String

    Public Sub New(Tipo As String)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.Tipo = Tipo
        Data_Hora = Ambiente.Data_Servidor
        Horario = Data_Hora.Value.ToString("HH:mm:ss")
        Linha_Nova = True
        Linha = New Livro_Ponto With {.Data = Data_Hora.Value.Date}
    End Sub

    Private _Data_Hora As Date?
    ''' <summary>The clock of the screen (the server's time, advanced by the screen every second).</summary>
    Public Property Data_Hora As Date?
        Get
            Return _Data_Hora
        End Get
        Set(value As Date?)
            SetProperty(_Data_Hora, value)
        End Set
    End Property

    Public ReadOnly Property Data_Hora_Atual As Date
        Get
            Return If(Data_Hora, Date.Now)
        End Get
    End Property

    Private _Horario As String
    Public Property Horario As String
        Get
            Return _Horario
        End Get
        Set(value As String)
            SetProperty(_Horario, value)
        End Set
    End Property

    Private _Habilita_Alteracao As Boolean
    ''' <summary>The times may be changed only once an employee (and, to alter, a day) is chosen.</summary>
    Public Property Habilita_Alteracao As Boolean
        Get
            Return _Habilita_Alteracao
        End Get
        Set(value As Boolean)
            SetProperty(_Habilita_Alteracao, value)
        End Set
    End Property

    ''' <summary>An empty day of today; Limpar_Funcionario also forgets the employee chosen.</summary>
    Public Overloads Sub Nova_Linha(Limpar_Funcionario As Boolean)
        If Limpar_Funcionario Then
            Detalhe_Funcionario.Valor_Salvar = Nothing
            Detalhe_Funcionario.Valor_Chave = Nothing
            Detalhe_Funcionario.Valor_Detalhe = Nothing
            Senha = ""
            Habilita_Alteracao = False
        End If
        Linha_Nova = True
        Linha = New Livro_Ponto With {.Data = Data_Hora_Atual.Date, .Ordem_Funcionario = Ordem_Funcionario()}
    End Sub

    Private Function Ordem_Funcionario() As Integer
        Dim Valor = Detalhe_Funcionario.Valor_Salvar
        If Valor Is Nothing OrElse Not IsNumeric(Valor) Then Return 0
        Return CInt(Valor)
    End Function

    ''' <summary>
    ''' Checks the employee chosen exists and reads the times already clocked on the day of the row.
    ''' </summary>
    Public Sub Valida_Funcionario()
        Dim Ordem = Ordem_Funcionario()
        If Ordem = 0 Then Throw New Campo_Obrigatorio_Branco("Funcionário")
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            If Not Contexto.Set(Of Funcionarios)().Any(Function(F) F.Ordem = Ordem) Then Throw New Campo_Incorreto("Funcionário", "Funcionário não encontrado.")
        End Using
        Pesquisar()
    End Sub

    ''' <summary>The employee must give his own password to clock in.</summary>
    Public Sub Busca_Funcionario()
        Dim Ordem = Ordem_Funcionario()
        If Ordem = 0 Then Throw New Campo_Obrigatorio_Branco("Funcionário")
        If String.IsNullOrEmpty(Senha) Then Throw New Campo_Obrigatorio_Branco("Senha")
        Dim Guardada As String
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Guardada = Contexto.Set(Of Funcionarios)().Where(Function(F) F.Ordem = Ordem).Select(Function(F) F.Senha).FirstOrDefault()
        End Using
        If Not Classe_Login.Senha_Confere(Guardada, Senha) Then Throw New Campo_Incorreto("Senha", "Senha incorreta.")
    End Sub

    ''' <summary>Reads the employee's row of the day of Linha.Data (a new one when he has not clocked that day).</summary>
    Public Overrides Sub Pesquisar()
        Dim Ordem = Ordem_Funcionario()
        If Ordem = 0 Then Throw New Campo_Obrigatorio_Branco("Funcionário")
        If Linha Is Nothing OrElse Not Linha.Data.HasValue Then Throw New Campo_Obrigatorio_Branco("Data")
        Dim Dia = Linha.Data.Value.Date
        Dim Dia_Seguinte = Dia.AddDays(1)
        If Not Acha1(Function(L) L.Ordem_Funcionario = Ordem AndAlso L.Data >= Dia AndAlso L.Data < Dia_Seguinte, Nothing, True) Then
            Linha_Nova = True
            Linha = New Livro_Ponto With {.Data = Dia, .Ordem_Funcionario = Ordem}
        End If
    End Sub

    ''' <summary>
    ''' Puts the time of the clock into the period's (M, T, N, E) entry or exit (E, S); an exit needs
    ''' the period's entry first.
    ''' </summary>
    Public Sub Valida_Data(Periodo As String, Entrada_Saida As String)
        Dim Nome_Periodo = Nome_Do_Periodo(Periodo)
        If Entrada_Saida = "S" AndAlso String.IsNullOrWhiteSpace(CStr(Valor(Linha, "Entrada_" & Nome_Periodo))) Then
            Throw New Campo_Incorreto("Saída", "Informe a entrada antes da saída (" & Nome_Periodo.ToLower() & ").")
        End If
        Propriedade(If(Entrada_Saida = "S", "Saida_", "Entrada_") & Nome_Periodo).SetValue(Linha, Data_Hora_Atual.ToString("HH:mm"), Nothing)
    End Sub

    ''' <summary>
    ''' Writes the day. Clocking in (Lancamento) stamps today's row of the employee; altering checks the
    ''' times given are hours of the day and each exit follows its entry.
    ''' </summary>
    Public Overloads Sub Gravar_Linha(Lancamento As Boolean)
        Dim Ordem = Ordem_Funcionario()
        If Ordem = 0 Then Throw New Campo_Obrigatorio_Branco("Funcionário")
        If Linha Is Nothing OrElse Not Linha.Data.HasValue Then Throw New Campo_Obrigatorio_Branco("Data")
        Valida_Horarios(Linha)
        Linha.Ordem_Funcionario = Ordem
        If Linha.Ordem_Filial = 0 AndAlso Ambiente.Filial_Atual.Instancia IsNot Nothing Then Linha.Ordem_Filial = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Each time is blank or "HH:mm", and an exit is not before its entry.</summary>
    Public Shared Sub Valida_Horarios(Dia As Livro_Ponto)
        For Each Periodo In {"Manha", "Tarde", "Noite", "Extra"}
            Dim Entrada = Hora(Dia, "Entrada_" & Periodo)
            Dim Saida = Hora(Dia, "Saida_" & Periodo)
            If Entrada.HasValue AndAlso Saida.HasValue AndAlso Saida.Value < Entrada.Value Then
                Throw New Campo_Incorreto("Saida_" & Periodo, "A saída (" & Periodo.ToLower() & ") não pode ser anterior à entrada.")
            End If
        Next
    End Sub

    Private Shared Function Hora(Dia As Livro_Ponto, Campo As String) As TimeSpan?
        Dim Texto = CStr(Valor(Dia, Campo))
        If String.IsNullOrWhiteSpace(Texto) Then Return Nothing
        Dim Lida As Date
        If Not Date.TryParseExact(Texto.Trim(), {"HH:mm", "H:mm", "HH:mm:ss"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Lida) Then
            Throw New Campo_Incorreto(Campo, "O horário '" & Texto & "' é inválido.")
        End If
        Return Lida.TimeOfDay
    End Function

    Private Shared Function Nome_Do_Periodo(Periodo As String) As String
        Select Case Periodo
            Case "M" : Return "Manha"
            Case "T" : Return "Tarde"
            Case "N" : Return "Noite"
            Case "E" : Return "Extra"
        End Select
        Throw New ArgumentException("Período desconhecido: " & Periodo)
    End Function

    Private Shared Function Propriedade(Campo As String) As Reflection.PropertyInfo
        Return GetType(Livro_Ponto).GetProperty(Campo)
    End Function

    Private Shared Function Valor(Dia As Livro_Ponto, Campo As String) As Object
        Return Propriedade(Campo).GetValue(Dia, Nothing)
    End Function

End Class

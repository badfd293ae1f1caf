Imports System.ComponentModel

''' <summary>
''' A code field bound to a row of another table: Valor_Chave is the code typed or shown
''' (Campo_Chave of the row), Valor_Detalhe the text shown beside it (Campo_Detalhe), Valor_Salvar
''' the key the edited row stores (Campo_Salvar, usually Ordem). Setting Valor_Chave or
''' Valor_Salvar looks the row up and fills the other values, unless Desabilita_Buscas is set (the
''' caller then fills them itself). Detalhes_Sub_Tabela(Of T) reads the rows of table T.
''' </summary>
Public MustInherit Class Detalhes_Sub_Tabela
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Event Valor_SalvarChanged()
    Public Event Valor_ChaveChanged()
    Public Event Selecionar_Selecionou_Entidade()

    Public ReadOnly Property Conexao As String
    Public ReadOnly Property Campo_Chave As String
    Public ReadOnly Property Campo_Detalhe As String
    Public ReadOnly Property Campo_Salvar As String
    ''' <summary>The greatest numeric code accepted (0: no limit).</summary>
    Public Property Valor_Maximo As Decimal
    ''' <summary>The field of the row read into Valor_Adicional.</summary>
    Public Property Campo_Adicional As String

    ''' <summary>While True, setting the values does not look rows up.</summary>
    Public Property Desabilita_Buscas As Boolean
    ''' <summary>While True, Selecionar and Cadastro_Basico do nothing.</summary>
    Public Property Somente_Leitura As Boolean

    Private _Valor_Salvar As Object
    Private _Valor_Chave As Object
    Private _Valor_Detalhe As Object = ""
    Private _Valor_Adicional As Object
    Private _Mensagem_Erro As String = ""
    Private _Valor_Salvar_Inicial As Object
    Private _Inicial_Registrado As Boolean

    Protected Sub New(Conexao As String, Campo_Chave As String, Campo_Detalhe As String, Campo_Salvar As String, Valor_Maximo As Decimal, Campo_Adicional As String)
        Me.Conexao = Conexao
        Me.Campo_Chave = Campo_Chave
        Me.Campo_Detalhe = Campo_Detalhe
        Me.Campo_Salvar = Campo_Salvar
        Me.Valor_Maximo = Valor_Maximo
        Me.Campo_Adicional = Campo_Adicional
    End Sub

    ''' <summary>The row whose Campo equals Valor, or Nothing.</summary>
    Protected MustOverride Function Procurar(Campo As String, Valor As Object) As Object

    ''' <summary>Keeps the row found (Linha_Detalhe).</summary>
    Protected MustOverride Sub Definir_Linha(Linha As Object)

#Region "Valores"

    Public Property Valor_Salvar As Object
        Get
            Return _Valor_Salvar
        End Get
        Set(value As Object)
            If Not _Inicial_Registrado Then
                _Valor_Salvar_Inicial = value
                _Inicial_Registrado = True
            End If
            Dim Mudou = Not Object.Equals(_Valor_Salvar, value)
            _Valor_Salvar = value
            If Not Desabilita_Buscas Then
                If Vazio(value) Then
                    Preencher(Nothing, False)
                Else
                    Preencher(Procurar(Campo_Salvar, value), False)
                End If
            End If
            Avisar("Valor_Salvar")
            If Mudou Then RaiseEvent Valor_SalvarChanged()
        End Set
    End Property

    Public Property Valor_Chave As Object
        Get
            Return _Valor_Chave
        End Get
        Set(value As Object)
            ' A box emptied gives no key (Nothing), as a key never given.
            If TypeOf value Is String Then value = If(CStr(value).Trim() = "", Nothing, CStr(value).Trim())
            Dim Mudou = Not Object.Equals(_Valor_Chave, value)
            _Valor_Chave = value
            If Not Desabilita_Buscas AndAlso Mudou Then
                Mensagem_Erro = ""
                If Vazio(value) Then
                    Preencher(Nothing, True)
                ElseIf Valor_Maximo > 0 AndAlso IsNumeric(value) AndAlso CDec(value) > Valor_Maximo Then
                    Preencher(Nothing, True)
                    Mensagem_Erro = "O código deve ser menor ou igual a " & Valor_Maximo.ToString() & "."
                Else
                    Dim Linha = Procurar(Campo_Chave, value)
                    Preencher(Linha, True)
                    If Linha Is Nothing Then Mensagem_Erro = "Código não encontrado."
                End If
            End If
            Avisar("Valor_Chave")
            If Mudou Then RaiseEvent Valor_ChaveChanged()
        End Set
    End Property

    Public Property Valor_Detalhe As Object
        Get
            Return _Valor_Detalhe
        End Get
        Set(value As Object)
            _Valor_Detalhe = value
            Avisar("Valor_Detalhe")
        End Set
    End Property

    ''' <summary>
    ''' The code and the text of the row chosen as one read-only field shows them ("code - text"; "" when none). Setting
    ''' it sets Valor_Chave to the code (the text before " - ").
    ''' </summary>
    Public Property Detalhe As String
        Get
            If Vazio(_Valor_Chave) Then Return ""
            Dim Texto = Convert.ToString(_Valor_Detalhe)
            Return Convert.ToString(_Valor_Chave) & If(String.IsNullOrEmpty(Texto), "", " - " & Texto)
        End Get
        Set(value As String)
            If value = Detalhe Then Exit Property
            Dim Fim = If(value, "").IndexOf(" - ")
            Valor_Chave = If(Fim < 0, If(value, ""), value.Substring(0, Fim))
        End Set
    End Property

    Public Property Valor_Adicional As Object
        Get
            Return _Valor_Adicional
        End Get
        Set(value As Object)
            _Valor_Adicional = value
            Avisar("Valor_Adicional")
        End Set
    End Property


    ''' <summary>Why the typed code was not accepted ("" when it was).</summary>
    Public Property Mensagem_Erro As String
        Get
            Return _Mensagem_Erro
        End Get
        Set(value As String)
            _Mensagem_Erro = If(value, "")
            Avisar("Mensagem_Erro")
        End Set
    End Property

    Private Shared Function Vazio(Valor As Object) As Boolean
        If Valor Is Nothing OrElse TypeOf Valor Is DBNull Then Return True
        If TypeOf Valor Is String Then Return CStr(Valor).Trim() = ""
        If IsNumeric(Valor) Then Return CDec(Valor) = 0
        Return False
    End Function

    ''' <summary>
    ''' Fills the values from the row found (Nothing clears them); Da_Chave: the code was typed, so
    ''' Valor_Chave stays as typed and Valor_Salvar follows the row.
    ''' </summary>
    Protected Sub Preencher(Linha As Object, Da_Chave As Boolean)
        Dim Anterior = Desabilita_Buscas
        Desabilita_Buscas = True
        Try
            Definir_Linha(Linha)
            If Linha Is Nothing Then
                If Da_Chave Then
                    Valor_Salvar = Nothing
                Else
                    Valor_Chave = Nothing
                End If
                Valor_Detalhe = ""
                Valor_Adicional = Nothing
            Else
                If Da_Chave Then
                    Valor_Salvar = Ler_Valor(Linha, Campo_Salvar)
                Else
                    Valor_Chave = Ler_Valor(Linha, Campo_Chave)
                End If
                Valor_Detalhe = Ler_Valor(Linha, Campo_Detalhe)
                Valor_Adicional = Ler_Valor(Linha, Campo_Adicional)
            End If
        Finally
            Desabilita_Buscas = Anterior
        End Try
    End Sub

    Protected Sub Avisar(Propriedade As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Propriedade))
        If Propriedade = "Valor_Chave" OrElse Propriedade = "Valor_Detalhe" Then RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Detalhe"))
    End Sub

#End Region

    ''' <summary>Clears the values (no row chosen).</summary>
    Public Sub Inicializar()
        Dim Anterior = Desabilita_Buscas
        Desabilita_Buscas = True
        Valor_Salvar = Nothing
        Valor_Chave = Nothing
        Valor_Detalhe = ""
        Valor_Adicional = Nothing
        Definir_Linha(Nothing)
        Mensagem_Erro = ""
        Desabilita_Buscas = Anterior
        _Inicial_Registrado = False
        _Valor_Salvar_Inicial = Nothing
    End Sub

    ''' <summary>Back to the key the values were first given (none: cleared).</summary>
    Public Sub Desfazer_Alteracoes()
        Dim Inicial = _Valor_Salvar_Inicial
        Dim Registrado = _Inicial_Registrado
        Mensagem_Erro = ""
        Valor_Salvar = Inicial
        _Inicial_Registrado = Registrado
        _Valor_Salvar_Inicial = Inicial
    End Sub

    ''' <summary>Makes the row the chosen one (as a selection in the search does).</summary>
    Protected Sub Escolher(Linha As Object)
        Mensagem_Erro = ""
        Dim Anterior = Desabilita_Buscas
        Desabilita_Buscas = True
        Valor_Salvar = Ler_Valor(Linha, Campo_Salvar)
        Valor_Chave = Ler_Valor(Linha, Campo_Chave)
        Valor_Detalhe = Ler_Valor(Linha, Campo_Detalhe)
        Valor_Adicional = Ler_Valor(Linha, Campo_Adicional)
        Definir_Linha(Linha)
        Desabilita_Buscas = Anterior
    End Sub

    Protected Sub Avisar_Selecao()
        RaiseEvent Selecionar_Selecionou_Entidade()
    End Sub

End Class

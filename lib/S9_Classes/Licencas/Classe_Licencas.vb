Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Licencas
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The licences informed for the modules sold apart and for the network (table Licencas): the licence screen lists
''' them and adds one (kind, serial number, check digit); the screens ask whether a module's licence exists.
''' </summary>
Public Class Classe_Licencas
    Inherits S9Classe_Dados(Of Licencas)

    Private _Tipo As String = ""
    Private _Serie As String = ""
    Private _Digito_Verificador As String = ""
    Private _Pesquisando As Boolean

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        AddHandler Pesquisa_Concluida, Sub()
                                           _Pesquisando = False
                                           Envia_Propriedade_Alterada(NameOf(Bot_OK_IsEnabled))
                                           Envia_Propriedade_Alterada(NameOf(Licencas))
                                       End Sub
    End Sub

    ''' <summary>Kind of the licence being informed.</summary>
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, value)
        End Set
    End Property

    ''' <summary>Serial number of the licence being informed.</summary>
    Public Property Serie As String
        Get
            Return _Serie
        End Get
        Set(value As String)
            SetProperty(_Serie, value)
        End Set
    End Property

    ''' <summary>Check digit of the licence being informed.</summary>
    Public Property Digito_Verificador As String
        Get
            Return _Digito_Verificador
        End Get
        Set(value As String)
            SetProperty(_Digito_Verificador, value)
        End Set
    End Property

    ''' <summary>A licence can be confirmed while no search is running.</summary>
    Public ReadOnly Property Bot_OK_IsEnabled As Boolean
        Get
            Return Not _Pesquisando
        End Get
    End Property

    ''' <summary>The licences read by the last search.</summary>
    Public ReadOnly Property Licencas As IEnumerable(Of Licencas)
        Get
            Return If(TryCast(Lista, IEnumerable(Of Licencas)), Enumerable.Empty(Of Licencas)())
        End Get
    End Property

    Public Overrides Sub Pesquisar()
        _Pesquisando = True
        Envia_Propriedade_Alterada(NameOf(Bot_OK_IsEnabled))
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return Contexto_Pesquisa.Set(Of Licencas)().OrderBy(Function(L) L.Licenca_Tipo).ThenBy(Function(L) L.Licenca_Serie)
    End Function

    ''' <summary>Starts a new licence to inform (the fields are emptied).</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Tipo = ""
        Serie = ""
        Digito_Verificador = ""
    End Sub

    ''' <summary>
    ''' Saves the licence informed after checking it: the fields filled (Campo_Obrigatorio_Branco), no other licence of
    ''' its kind (Valor_Ja_Esta_na_Lista "Série Licença": Substituir_Licenca_Rede replaces it) and the serial number
    ''' with its check digit confirmed by the licence server (Campo_Incorreto).
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        Validar_Campos()
        Dim Tipo_Informado = Tipo
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            If Contexto.Set(Of Licencas)().Any(Function(L) L.Licenca_Tipo = Tipo_Informado) Then
                Throw New Valor_Ja_Esta_na_Lista("Série Licença")
            End If
        End Using
        Confirmar_Licenca()
        Gravar_Licenca()
    End Sub

    ''' <summary>Removes the licence of the same kind and saves the one informed in its place (checked as Gravar_Linha does).</summary>
    Public Sub Substituir_Licenca_Rede()
        Validar_Campos()
        Confirmar_Licenca()
        Dim Tipo_Informado = Tipo
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Contexto.Set(Of Licencas)().RemoveRange(Contexto.Set(Of Licencas)().Where(Function(L) L.Licenca_Tipo = Tipo_Informado))
            Contexto.SaveChanges()
        End Using
        Gravar_Licenca()
    End Sub

    ''' <summary>Whether a confirmed licence of the module was informed.</summary>
    Public Function Verifica_Existencia_Licenca(Modulo As Modulos) As Boolean
        Dim Nome = Modulo.ToString()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Return Contexto.Set(Of Licencas)().Where(Function(L) L.Licenca_Tipo = Nome).ToList().
                Any(Function(L) Servidor_Licencas.Confirmar(L.Licenca_Serie, L.Licenca_Tipo, L.Licenca_Numero))
        End Using
    End Function

    Private Sub Validar_Campos()
        If String.IsNullOrWhiteSpace(Tipo) Then Throw New Campo_Obrigatorio_Branco("Tipo")
        If String.IsNullOrWhiteSpace(Serie) Then Throw New Campo_Obrigatorio_Branco("Série")
        If String.IsNullOrWhiteSpace(Digito_Verificador) Then Throw New Campo_Obrigatorio_Branco("Dígito Verificador")
    End Sub

    Private Sub Confirmar_Licenca()
        If Not Servidor_Licencas.Confirmar(Serie, Tipo, Digito_Verificador) Then
            Throw New Campo_Incorreto("Número de Série / Dígito Verificador", "Número de série ou dígito verificador inválido.")
        End If
    End Sub

    Private Sub Gravar_Licenca()
        If Linha Is Nothing Then MyBase.Nova_Linha()
        Linha.Licenca_Tipo = Tipo
        Linha.Licenca_Serie = Serie
        Linha.Licenca_Numero = Digito_Verificador
        MyBase.Gravar_Linha()
    End Sub

End Class

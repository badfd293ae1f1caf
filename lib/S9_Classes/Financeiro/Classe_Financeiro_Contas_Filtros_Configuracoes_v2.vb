Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>
''' The layout of an accounts search, kept per branch and user by Classe_Configuracoes_Filtros: the three filter
''' fields shown first (Campo1 to Campo3), the group of account kinds searched (Tipos_De_Conta), whether the filters
''' are always open. A screen takes fields (Campos_Remover) and groups (Tipos_Remover) out of the choice.
''' </summary>
Public Class Classe_Financeiro_Contas_Filtros_Configuracoes_v2
    Inherits BindableBase

    Private ReadOnly _Nome_Tela As String
    Private _Campo1 As Itens_Filtro_Pesquisa = Itens_Filtro_Pesquisa.Cliente_Fornecedor
    Private _Campo2 As Itens_Filtro_Pesquisa = Itens_Filtro_Pesquisa.Vencimento
    Private _Campo3 As Itens_Filtro_Pesquisa = Itens_Filtro_Pesquisa.Emissao
    Private _Tipos_De_Conta As Object = Ex_Enumeradores.Ler_Codigo(Tipos_De_Conta_Grupo.Parcelamentos)
    Private _Sempre_Mostrar As Boolean
    Private _Gravados As Object()

    Public ReadOnly Property Campos_Remover As New List(Of Itens_Filtro_Pesquisa)
    Public ReadOnly Property Tipos_Remover As New List(Of Tipos_De_Conta_Grupo)
    ''' <summary>The groups of account kinds that may be chosen: code and name, as the settings screen lists them.</summary>
    Public ReadOnly Property Opcoes_Tipos_De_Conta As New ObservableCollection(Of Item_Lista)

    Public Sub New(Nome_Busca As String)
        _Nome_Tela = "BUSCA_FINANCEIRO_" & If(Nome_Busca, "").ToUpper()
        Atualiza_Tipos_De_Conta()
        If Not String.IsNullOrWhiteSpace(Ambiente.Banco_Dados.Conexao_Shop9) Then Carregar()
        Guardar()
    End Sub

    ''' <summary>The filter fields that may be chosen (all but those removed): code and text, as the settings screen lists them.</summary>
    Public ReadOnly Property Campos As List(Of Item_Lista)
        Get
            Return Item_Lista.Do_Enum(GetType(Itens_Filtro_Pesquisa)).Where(Function(C) Not Campos_Remover.Contains(CType(C.Codigo, Itens_Filtro_Pesquisa))).ToList()
        End Get
    End Property

    ''' <summary>Offers again every group of account kinds but those in Tipos_Remover.</summary>
    Public Sub Atualiza_Tipos_De_Conta()
        Opcoes_Tipos_De_Conta.Clear()
        For Each Tipo As Tipos_De_Conta_Grupo In [Enum].GetValues(GetType(Tipos_De_Conta_Grupo))
            If Not Tipos_Remover.Contains(Tipo) Then Opcoes_Tipos_De_Conta.Add(New Item_Lista(CInt(Ex_Enumeradores.Ler_Codigo(Tipo)), Ex_Enumeradores.Ler_Nome(Tipo)))
        Next
    End Sub

    ''' <summary>
    ''' Offers the filter fields again after Campos_Remover changed: a chosen field that was removed gives its
    ''' place to the first field still offered and not chosen yet.
    ''' </summary>
    Public Sub Atualiza_Filtro_Pesquisa()
        Dim Livres = Campos.Select(Function(C) CType(C.Codigo, Itens_Filtro_Pesquisa)).Where(Function(C) C <> Campo1 AndAlso C <> Campo2 AndAlso C <> Campo3).ToList()
        Dim Substituto = Function(Atual As Itens_Filtro_Pesquisa) As Itens_Filtro_Pesquisa
                             If Not Campos_Remover.Contains(Atual) OrElse Livres.Count = 0 Then Return Atual
                             Dim Novo = Livres(0)
                             Livres.RemoveAt(0)
                             Return Novo
                         End Function
        Campo1 = Substituto(Campo1)
        Campo2 = Substituto(Campo2)
        Campo3 = Substituto(Campo3)
        Envia_Propriedade_Alterada("Campos")
    End Sub

    Public Property Campo1 As Itens_Filtro_Pesquisa
        Get
            Return _Campo1
        End Get
        Set(value As Itens_Filtro_Pesquisa)
            SetProperty(_Campo1, value)
            Envia_Propriedade_Alterada("Opcao_Campo_1")
        End Set
    End Property

    Public Property Campo2 As Itens_Filtro_Pesquisa
        Get
            Return _Campo2
        End Get
        Set(value As Itens_Filtro_Pesquisa)
            SetProperty(_Campo2, value)
            Envia_Propriedade_Alterada("Opcao_Campo_2")
        End Set
    End Property

    Public Property Campo3 As Itens_Filtro_Pesquisa
        Get
            Return _Campo3
        End Get
        Set(value As Itens_Filtro_Pesquisa)
            SetProperty(_Campo3, value)
            Envia_Propriedade_Alterada("Opcao_Campo_3")
        End Set
    End Property

    ''' <summary>The fields chosen, as the settings screen binds them.</summary>
    Public Property Opcao_Campo_1 As Integer
        Get
            Return Campo1
        End Get
        Set(value As Integer)
            Campo1 = CType(value, Itens_Filtro_Pesquisa)
        End Set
    End Property

    Public Property Opcao_Campo_2 As Integer
        Get
            Return Campo2
        End Get
        Set(value As Integer)
            Campo2 = CType(value, Itens_Filtro_Pesquisa)
        End Set
    End Property

    Public Property Opcao_Campo_3 As Integer
        Get
            Return Campo3
        End Get
        Set(value As Integer)
            Campo3 = CType(value, Itens_Filtro_Pesquisa)
        End Set
    End Property

    ''' <summary>The code of the group of account kinds searched (Tipos_De_Conta_Grupo).</summary>
    Public Property Tipos_De_Conta As Object
        Get
            Return _Tipos_De_Conta
        End Get
        Set(value As Object)
            SetProperty(_Tipos_De_Conta, value)
            Envia_Propriedade_Alterada("Codigo_Tipo_De_Conta")
        End Set
    End Property

    Public Property Codigo_Tipo_De_Conta As Object
        Get
            Return Tipos_De_Conta
        End Get
        Set(value As Object)
            Tipos_De_Conta = value
        End Set
    End Property

    ''' <summary>The filters are always shown open.</summary>
    Public Property Sempre_Mostrar As Boolean
        Get
            Return _Sempre_Mostrar
        End Get
        Set(value As Boolean)
            SetProperty(_Sempre_Mostrar, value)
            Envia_Propriedade_Alterada("Mostra_Filtros_Dicionario")
        End Set
    End Property

    Public Property Mostra_Filtros_Dicionario As Boolean
        Get
            Return Sempre_Mostrar
        End Get
        Set(value As Boolean)
            Sempre_Mostrar = value
        End Set
    End Property

#Region "Gravação"
    Private Function Dados() As Classe_Configuracoes_Filtros
        Dim Filial As Integer = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        Dim Usuario As Integer = If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem))
        Return New Classe_Configuracoes_Filtros(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Filial, Usuario, _Nome_Tela, "", True)
    End Function

    Private Sub Carregar()
        Dim Lidos = Dados()
        _Campo1 = CType(CInt(Lidos.Valor_Campo("CAMPO1", CInt(_Campo1))), Itens_Filtro_Pesquisa)
        _Campo2 = CType(CInt(Lidos.Valor_Campo("CAMPO2", CInt(_Campo2))), Itens_Filtro_Pesquisa)
        _Campo3 = CType(CInt(Lidos.Valor_Campo("CAMPO3", CInt(_Campo3))), Itens_Filtro_Pesquisa)
        _Tipos_De_Conta = CInt(Lidos.Valor_Campo("TIPOS_DE_CONTA", _Tipos_De_Conta))
        _Sempre_Mostrar = CStr(Lidos.Valor_Campo("SEMPRE_MOSTRAR", "False")).Equals("True", StringComparison.OrdinalIgnoreCase)
    End Sub

    Private Sub Guardar()
        _Gravados = {_Campo1, _Campo2, _Campo3, _Tipos_De_Conta, _Sempre_Mostrar}
    End Sub

    ''' <summary>Writes the layout chosen.</summary>
    Public Sub Salvar_Configuracoes()
        Dim Gravar = Dados()
        Gravar.Valor_Campo("CAMPO1") = CInt(_Campo1)
        Gravar.Valor_Campo("CAMPO2") = CInt(_Campo2)
        Gravar.Valor_Campo("CAMPO3") = CInt(_Campo3)
        Gravar.Valor_Campo("TIPOS_DE_CONTA") = _Tipos_De_Conta
        Gravar.Valor_Campo("SEMPRE_MOSTRAR") = _Sempre_Mostrar
        Gravar.Gravar_Lista_Sync()
        Guardar()
    End Sub

    ''' <summary>Goes back to the layout last read or written.</summary>
    Public Sub Cancela_Alteracoes()
        _Campo1 = CType(_Gravados(0), Itens_Filtro_Pesquisa)
        _Campo2 = CType(_Gravados(1), Itens_Filtro_Pesquisa)
        _Campo3 = CType(_Gravados(2), Itens_Filtro_Pesquisa)
        _Tipos_De_Conta = _Gravados(3)
        _Sempre_Mostrar = CBool(_Gravados(4))
        Envia_Propriedade_Alterada("")
    End Sub
#End Region

End Class

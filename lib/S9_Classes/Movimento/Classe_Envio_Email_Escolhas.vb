Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' What the e-mail panels offer to choose from, for the controllers of an e-mail (of a movement, of an NF-e, of a
''' CF-e): the server settings and the layouts of the e-mail's kind (Tipo_Layout_Email), by name, and the ones chosen
''' (0: none chosen). A choice the lists do not hold yet (one just added) reads the lists again.
''' </summary>
Public MustInherit Class Classe_Envio_Email_Escolhas
    Inherits BindableBase

    Protected _Lista_Configuracoes_Email As List(Of Configuracoes_Email)
    Protected _Lista_Layouts_Email As List(Of Configuracoes_Email_Layout)
    Protected _Ordem_Configuracao_Email As Integer
    Protected _Ordem_Configuracao_Email_Layout As Integer

    ''' <summary>The kind of e-mail whose layouts are offered.</summary>
    Protected MustOverride ReadOnly Property Tipo_Layout_Email As Enumerador.Tipo_Tela_Email

    ''' <summary>The server settings registered, by name, as the panel's list offers them.</summary>
    Public ReadOnly Property Lista_Configuracoes_Email As List(Of Configuracoes_Email)
        Get
            If _Lista_Configuracoes_Email Is Nothing Then
                Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    _Lista_Configuracoes_Email = Classe_Configuracoes_Email.Configuracoes_Por_Nome(Contexto)
                End Using
            End If
            Return _Lista_Configuracoes_Email
        End Get
    End Property

    ''' <summary>The layouts of the e-mail's kind, by name, as the panel's list offers them.</summary>
    Public ReadOnly Property Lista_Layouts_Email As List(Of Configuracoes_Email_Layout)
        Get
            If _Lista_Layouts_Email Is Nothing Then
                Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    _Lista_Layouts_Email = Classe_Configuracoes_Email_Layout.Layouts_Do_Tipo(Contexto, Tipo_Layout_Email)
                End Using
            End If
            Return _Lista_Layouts_Email
        End Get
    End Property

    ''' <summary>The server settings the e-mail goes with (0: the first there is).</summary>
    Public Property Ordem_Configuracao_Email As Integer
        Get
            Return _Ordem_Configuracao_Email
        End Get
        Set(value As Integer)
            _Ordem_Configuracao_Email = value
            If value <> 0 AndAlso _Lista_Configuracoes_Email IsNot Nothing AndAlso Not _Lista_Configuracoes_Email.Any(Function(C) C.Ordem = value) Then
                _Lista_Configuracoes_Email = Nothing
                Envia_Propriedade_Alterada("Lista_Configuracoes_Email")
            End If
            Envia_Propriedade_Alterada("Ordem_Configuracao_Email")
            Envia_Propriedade_Alterada("Configuracao_Email")
        End Set
    End Property

    ''' <summary>The layout of the e-mail (0: the kind's default).</summary>
    Public Property Ordem_Configuracao_Email_Layout As Integer
        Get
            Return _Ordem_Configuracao_Email_Layout
        End Get
        Set(value As Integer)
            _Ordem_Configuracao_Email_Layout = value
            If value <> 0 AndAlso _Lista_Layouts_Email IsNot Nothing AndAlso Not _Lista_Layouts_Email.Any(Function(L) L.Ordem = value) Then
                _Lista_Layouts_Email = Nothing
                Envia_Propriedade_Alterada("Lista_Layouts_Email")
            End If
            Envia_Propriedade_Alterada("Ordem_Configuracao_Email_Layout")
            Envia_Propriedade_Alterada("Configuracao_Email_Layout")
        End Set
    End Property

    ''' <summary>The contacts of a customer or supplier, in their order.</summary>
    Protected Shared Function Contatos_Cli_For(Ordem_Cli_For As Integer) As System.Collections.ObjectModel.ObservableCollection(Of Cli_For_Contatos)
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Return New System.Collections.ObjectModel.ObservableCollection(Of Cli_For_Contatos)(
                Contexto.Set(Of Cli_For_Contatos)().AsNoTracking().Where(Function(C) C.Ordem_Cli_For = Ordem_Cli_For).OrderBy(Function(C) C.Ordem).ToList())
        End Using
    End Function

End Class

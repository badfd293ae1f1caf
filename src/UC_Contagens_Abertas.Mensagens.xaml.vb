' Starts Pesquisar_Contagens through a message handler on load and disconnects it on unload. On an
' interaction request, it opens Estoque.Tela_Contagem_Estoque for the handler's Codigo_Contagem.
Imports System.Windows
Imports S9_Classes
Imports S9_Classe_Dados
Public Class UC_Contagens_Abertas

    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Handles_Mensagens.Controlador = Controlador
        Handles_Mensagens.Pesquisar_Contagens()
    End Sub

    Private Sub MeSender_Frame_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Handles_Mensagens.Desconectar()
    End Sub

    ''' <summary>
    ''' Holds a Contagem_Estoque for binding. Nothing in this file reads or writes it apart from the
    ''' property.
    ''' </summary>
    Dim _Contagem As Contagem_Estoque
    Public Property Contagem As Contagem_Estoque
        Set(value As Contagem_Estoque)
            _Contagem = value
        End Set
        Get
            Return _Contagem
        End Get
    End Property

    WithEvents Handles_Mensagens As New Handles_Mensagens


    Private Sub Handles_Mensagens_solicita_interacao_tela(tela As Telas, e As Handles_Mensagens.Interacoes_Args) Handles Handles_Mensagens.solicita_interacao_tela
        ' The key is matched on CODIGO, and neither tela nor e is consulted.
        Acao_Interacao_Tela.Abrir_Manutencao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Controlador, "Estoque.Tela_Contagem_Estoque", "Contagem", Handles_Mensagens.Codigo_Contagem, "CODIGO", False, Nothing)
    End Sub



End Class

' Code-behind for a screen whose bindings resolve against a Classe_Classificacao_ABC controller
' created with it, and which exposes that controller as Controlador.
Imports System.Windows
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Excecao

Public Class ClassificacaoAbcScreen

    '*********************************************************************************************
    '* PROPRIEDADES
    '*********************************************************************************************

    Public ReadOnly Property Controlador As Classe_Classificacao_ABC

    '*********************************************************************************************
    '* CONSTRUTORES
    '*********************************************************************************************

    Public Sub New()

        ' Esta chamada é exigida pelo Windows Form Designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        _Controlador = New Classe_Classificacao_ABC
        DataContext = Controlador

    End Sub

    Private Sub Tela_Classificacao_Produtos_ABC_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance, so Carregar_Tela runs once
        ' per screen even if Loaded fires again.
        Static _loadStarted As Boolean = False
        If _loadStarted Then Return
        _loadStarted = True
        Carregar_Tela()
    End Sub


End Class

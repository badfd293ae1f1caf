Imports System.Windows
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Excecao
Imports System.ComponentModel

Public Class UC_Classificacao_Produtos_ABC_Gravar

    '*********************************************************************************************
    '* PROPRIEDADES
    '*********************************************************************************************

    Private _Tela_Pai As ClassificacaoAbcScreen
    ''' <summary>
    ''' Finds the enclosing ClassificacaoAbcScreen on first access and caches it. While the cached
    ''' value is Nothing, every access repeats the visual tree lookup.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As ClassificacaoAbcScreen
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of ClassificacaoAbcScreen)(Me)
            End If
            Return _Tela_Pai
        End Get
    End Property

    '*********************************************************************************************
    '* CONSTRUTORES
    '*********************************************************************************************

    Public Sub New()

        ' Esta chamada é exigida pelo Windows Form Designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

    Private Sub B_Gerar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gerar.Click
        Gerar()
    End Sub

    Private Sub Gerar()

    End Sub

End Class

' A dockable screen whose XAML binds to itself through DataContext, exposing a list of
' Classe_Codigo_Ordem. When the header's close finishes, it returns focus to the control given at
' construction.
Imports System.Windows.Controls
Imports S9_Classes

Public Class Tela_Clientes_Inativados

    Inherits JaltaRioControls.JaltaRioTela_Acoplavel


#Region "Atributos"

    Private _Retorno_Foco As Control

#End Region 'Atributos

#Region "Propriedades"

    Private _Lista_Inativados As List(Of Classe_Codigo_Ordem)
    Public Property Lista_Inativados As List(Of Classe_Codigo_Ordem)
        Get
            Return _Lista_Inativados
        End Get
        Set(value As List(Of Classe_Codigo_Ordem))
            _Lista_Inativados = value
        End Set
    End Property

#End Region 'Propriedades

#Region "Construtores"

    Public Sub New(Retorno_Foco As Control)

        ' This call is required by the designer.
        InitializeComponent()

        _Retorno_Foco = Retorno_Foco

        Me.DataContext = Me
        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region 'Construtores

#Region "Métodos"

    Private Sub Botoes_Cabecalho_Depois_Fechar() Handles Botoes_Cabecalho.Depois_Fechar

        ' Retorno_Foco comes from the constructor and receives focus after the header's close
        ' completes.
        _Retorno_Foco.Focus()


    End Sub

#End Region 'Métodos

End Class

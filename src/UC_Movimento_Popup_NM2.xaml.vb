' Popup that keeps the fiscal document given to its constructor and exposes it, read-only, to its
' own XAML bindings.
Imports System.ComponentModel
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRioControls

Public Class UC_Movimento_Popup_NM2
    Inherits JaltaRioPopup

    Private _Documento_Fiscal As Movimento_Documentos_Fiscais
    Public ReadOnly Property Documento_Fiscal() As Movimento_Documentos_Fiscais
        Get
            Return _Documento_Fiscal
        End Get
    End Property

    Public Sub New(ByVal Documento_Fiscal As Movimento_Documentos_Fiscais)

        ' Chamada necessária ao projetista.
        InitializeComponent()

        ' Insira qualquer inicialização após a chamada InitializeComponent().
        _Documento_Fiscal = Documento_Fiscal
        ' With the popup itself as DataContext, binding paths start at Documento_Fiscal, which has
        ' no setter and so stays fixed after construction.
        Me.DataContext = Me
    End Sub

End Class

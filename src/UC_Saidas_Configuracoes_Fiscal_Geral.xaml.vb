' Gives the general fiscal control lazy access to its enclosing configuration screen, which is
' found by walking up the visual tree and then cached.
Imports JaltaRio_Funcoes
Imports System.Windows
Imports S9_Classes
Imports S9_Ambiente

Public Class UC_Saidas_Configuracoes_Fiscal_Geral
    Inherits System.Windows.Controls.UserControl

#Region " Tela Pai "

    Private _Tela_Pai As Tela_Saidas_Configuracoes
    Public ReadOnly Property Tela_Pai As Tela_Saidas_Configuracoes
        Get
            ' A Nothing result is not kept, so a later read searches the tree again.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Saidas_Configuracoes)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get
    End Property

#End Region

End Class

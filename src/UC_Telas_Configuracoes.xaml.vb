' Stores a CountSearchScreen in the Tela_Pai property, which callers can both set and read; the
' class defines no other behavior.
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports Microsoft.VisualBasic
Imports TXTextControl
Imports System.Windows
Imports S9_Funcoes
Imports S9_Funcoes.Fila.Notificacao
Imports System.Windows.Media.Animation

Public Class UC_Telas_Configuracoes

#Region "Propriedades"


    Private _Tela_Pai As CountSearchScreen
    Public Property Tela_Pai() As CountSearchScreen
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As CountSearchScreen)

            _Tela_Pai = value

        End Set
    End Property


#End Region


End Class

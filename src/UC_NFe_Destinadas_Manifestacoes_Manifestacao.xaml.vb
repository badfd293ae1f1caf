' Code-behind for a user control; its only member, the constructor, loads the layout defined in
' the XAML.
#Region "Imports"

Imports S9_Classe_Dados
Imports System.Windows.Threading
Imports System.Drawing
Imports S9_Funcoes
Imports TXTextControl
Imports System.Net.Mail
Imports S9_Classe_Dados.Util
Imports S9_Recursos

#End Region

Public Class UC_NFe_Destinadas_Manifestacoes_Manifestacao

#Region "Construtores"

    Public Sub New()

        Me.InitializeComponent()

    End Sub

#End Region

End Class

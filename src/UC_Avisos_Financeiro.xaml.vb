' Opens a help popup when either of two help buttons on this control is released, and anchors the
' popup to that button. Each handler creates and shows a new popup only when none has been made
' yet or the last one reports Fechado, so clicks while one is open do nothing.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Recursos
Imports S9_Utilitarios_Dados
Imports System.Data.Linq.SqlClient
Imports System.Data.SqlClient
Imports S9_Email
Imports S9_DirtyChecker
Public Class UC_Avisos_Financeiro
    
   

#Region "Mover Tela"

    Private Sub B_Ajuda_Financeiro_Diario_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Financeiro_Diario.MouseUp

        ' A Static local lives on between clicks, one per control instance, and is Nothing until
        ' the first click.
        Static dja As Ajuda_Financeiro_Diario

        If dja Is Nothing OrElse dja.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            dja = New Ajuda_Financeiro_Diario
            dja.Mostrar(Me, B_Ajuda_Financeiro_Diario)

        End If

    End Sub
    Private Sub B_Ajuda_Retirados_Protesto_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Retirados_Protesto.MouseUp

        Static djb As Ajuda_Protesto_Retirados

        If djb Is Nothing OrElse djb.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then

            djb = New Ajuda_Protesto_Retirados
            djb.Mostrar(Me, B_Ajuda_Retirados_Protesto)

        End If

    End Sub
#End Region
End Class

' Abstract base class that gives derived classes a protected way to raise its parameterless
' Fechou_Tela event.
Imports S9_Recursos
Imports S9_Classe_Dados
Imports S9_Classes
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Windows.Forms
Imports System.Windows.Threading
Imports JaltaRio_Boletos
Imports S9_Ambiente
Imports System.Windows

Public MustInherit Class UC_Edita_Cli_For

    ' Eventos:
    Public Event Fechou_Tela()
    ''' <summary>
    ''' Derived classes must call this, since Visual Basic lets only the declaring class raise an
    ''' event; with no handlers attached, RaiseEvent does nothing.
    ''' </summary>
    Protected Sub Enviar_Aviso_Fechou_Tela()
        RaiseEvent Fechou_Tela()
    End Sub

End Class

Imports JaltaRioControls

Public Class Tela_SAT_Desbloquear : Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Builds the unlock view's layout; no handlers are attached here.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'Este Chamado é requerido pelo Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call. 

    End Sub


End Class

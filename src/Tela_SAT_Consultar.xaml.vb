''' <summary>
''' Shows the device's query messages; its text blocks have no bindings.
''' </summary>
Public Class Tela_SAT_Consultar
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Public Sub New()
        MyBase.New
        InitializeComponent()
    End Sub
End Class

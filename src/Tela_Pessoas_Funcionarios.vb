''' <summary>
''' The employee area ("Pessoas") as the menu opens it: the screen the employee groups register
''' (Tela_Grupos_Funcionarios) is placed in, holding the area's controllers (ITela_Pai_Funcionarios); it lists the
''' groups and starts a new one.
''' </summary>
Public Class Tela_Pessoas_Funcionarios
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements S9_Classes.ITela_Pai_Funcionarios

    Public ReadOnly Property Controlador As New S9_Classes.Classe_Pessoas_Funcionarios Implements S9_Classes.ITela_Pai_Funcionarios.Controlador

    Public Sub New()
        Dim Grupos As New Tela_Grupos_Funcionarios
        Dim Raiz As New System.Windows.Controls.Grid
        Raiz.Children.Add(Grupos)
        Content = Raiz
        Controlador.Controlador_Grupos_Funcionarios.Pesquisar_Todos()
        Controlador.Controlador_Grupos_Funcionarios.Nova_Linha()
        Grupos.Define_Tela_Pai(Me)
    End Sub

End Class

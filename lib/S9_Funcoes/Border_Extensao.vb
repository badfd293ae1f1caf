Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente

''' <summary>Outer border of a screen in the colours of its module.</summary>
Public Module Border_Extensao

    ''' <summary>Applies the module's outer-border style (Estilo_Borda_Externa_&lt;module&gt;) to the border; a module without
    ''' its own style keeps the border as it is.</summary>
    Public Sub Estilo_Borda_Externa(Borda As Border, Estilo As Ambiente.Estilo_Borda_Fundo_Modulos)
        If Borda Is Nothing Then Exit Sub
        Dim Nome As String = Estilo.ToString()
        Select Case Estilo
            Case Ambiente.Estilo_Borda_Fundo_Modulos.Cadastros, Ambiente.Estilo_Borda_Fundo_Modulos.Cadastro_Basico
                Nome = "Cadastro"
            Case Ambiente.Estilo_Borda_Fundo_Modulos.Movimentos
                Nome = "Movimento"
        End Select
        Dim Recurso As Style = TryCast(Borda.TryFindResource("Estilo_Borda_Externa_" & Nome), Style)
        If Recurso IsNot Nothing AndAlso (Recurso.TargetType Is Nothing OrElse Recurso.TargetType.IsAssignableFrom(GetType(Border))) Then
            Borda.Style = Recurso
        End If
    End Sub

End Module

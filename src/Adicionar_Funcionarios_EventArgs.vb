' Holds a FuncionariosBase collection, given to the constructor, alongside an optional Control
' that callers may set afterwards.
Imports S9_Classe_Dados
Imports System.Collections.ObjectModel

Public Class Adicionar_Funcionarios_EventArgs

    Sub New(ByVal Lista_Funcionarios As ObservableCollection(Of S9_Classe_Dados.FuncionariosBase))
        ' Stores the caller's collection reference itself, so changes made through either
        ' reference are shared.
        Me.Lista_Funcionarios = Lista_Funcionarios
    End Sub

    Public Property Lista_Funcionarios As ObservableCollection(Of S9_Classe_Dados.FuncionariosBase)
    ''' <summary>
    ''' The constructor does not set this, so it stays Nothing until assigned.
    ''' </summary>
    Public Property Objeto_Foco As System.Windows.Controls.Control
End Class

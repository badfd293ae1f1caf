' Bundles an ObservableCollection of Grupos_Funcionarios_Detalhe with a focus Control and three
' Boolean flags, all settable, into one argument object.
Imports System.Collections.ObjectModel
Imports S9_Classe_Dados
Imports System.Windows.Controls

Public Class Adicionar_Grupos_EventArgs
    Public Property Lista_Grupos As ObservableCollection(Of Grupos_Funcionarios_Detalhe)
    Public Property Objeto_Foco As Control
    Public Property Cancelar_Task As Boolean
    Public Property Voltar_Apos_Task As Boolean
    Public Property Voltar_Apos_Cancelar_Task As Boolean
    ''' <summary>
    ''' Only the list is set here, so Objeto_Foco stays Nothing and the flags stay False until
    ''' assigned.
    ''' </summary>
    Public Sub New(ByVal Lista_Grupos As ObservableCollection(Of Grupos_Funcionarios_Detalhe))
        Me.Lista_Grupos = Lista_Grupos
    End Sub
End Class

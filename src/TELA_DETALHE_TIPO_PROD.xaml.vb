' Declares a user control whose derived code can notify listeners of a selected set of entities
' through the Selecionou_Entidade event.
Imports System.Windows.Controls
Imports S9_Classes
Public Class Tela_Detalhe_Tipo_Prod
    Inherits UserControl

    Public Event Selecionou_Entidade(ByVal Entidade_Selecionada As IEnumerable(Of Object))
    Protected Sub Levanta_Selecionou_Entidade(ByVal Entidade_Selecionada As IEnumerable(Of Object))
        RaiseEvent Selecionou_Entidade(Entidade_Selecionada)

    End Sub
End Class

Imports System.Collections.ObjectModel

''' <summary>
''' Propriedade anexada Propriedades: as propriedades (Salva_Propriedade_Controle) que um controle guarda ao sair da tela
''' e repõe ao abrir de novo; uma entrada sem Controle guarda a do próprio controle.
''' </summary>
Public Class SaveLoadProperty

    Public Shared ReadOnly PropriedadesProperty As DependencyProperty = DependencyProperty.RegisterAttached("Propriedades", GetType(ObservableCollection(Of Salva_Propriedade_Controle)), GetType(SaveLoadProperty))

    Public Shared Function GetPropriedades(Elemento As DependencyObject) As ObservableCollection(Of Salva_Propriedade_Controle)
        Dim Lista = CType(Elemento.GetValue(PropriedadesProperty), ObservableCollection(Of Salva_Propriedade_Controle))
        If Lista Is Nothing Then
            Lista = New ObservableCollection(Of Salva_Propriedade_Controle)
            SetPropriedades(Elemento, Lista)
            Dim Controle = TryCast(Elemento, FrameworkElement)
            If Controle IsNot Nothing Then
                AddHandler Controle.Loaded, Sub() Percorrer(Controle, Sub(P) P.Restaurar())
                AddHandler Controle.Unloaded, Sub() Percorrer(Controle, Sub(P) P.Salvar())
            End If
        End If
        Return Lista
    End Function

    Public Shared Sub SetPropriedades(Elemento As DependencyObject, Valor As ObservableCollection(Of Salva_Propriedade_Controle))
        Elemento.SetValue(PropriedadesProperty, Valor)
    End Sub

    Private Shared Sub Percorrer(Controle As FrameworkElement, Acao As Action(Of Salva_Propriedade_Controle))
        For Each Propriedade In GetPropriedades(Controle)
            If Propriedade.Controle Is Nothing Then Propriedade.Controle = Controle
            Acao(Propriedade)
        Next
    End Sub

End Class

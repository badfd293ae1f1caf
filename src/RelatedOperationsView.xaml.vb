Imports System.Windows.Controls

Partial Public Class RelatedOperationsView
    Inherits UserControl

#Region "Eventos"

    ''' <summary>
    ''' SelectionChanged bubbles up from nested selectors, so only changes raised by ListBox_Busca
    ''' itself are handled.
    ''' </summary>
    Private Async Sub ListBox_Busca_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        If TypeOf e.OriginalSource Is ListBox Then

            Dim Lista As ListBox = CType(e.OriginalSource, ListBox)

            If Lista.Name = "ListBox_Busca" Then

                If e.AddedItems.Count <> 0 Then

                    If DataContext IsNot Nothing Then

                        ' The DataContext must be a Classe_Classe_Imposto and the added item a
                        ' Classe_Imposto, otherwise CType throws.
                        Dim Classe As S9_Classes.Classe_Classe_Imposto = CType(DataContext, S9_Classes.Classe_Classe_Imposto)
                        Dim Imposto As S9_Classe_Dados.Classe_Imposto = CType(e.AddedItems(0), S9_Classe_Dados.Classe_Imposto)

                        ' Se já existe um carregamento em andamento, aguarda o seu término
                        If _Task_Atual_Carregando_Operacoes IsNot Nothing Then

                            ' Holds only the latest waiting selection. If A is loading, B waits for
                            ' it, and C picked meanwhile takes B's place.
                            _Proxima_Classe_Carregar_Operacoes = Imposto

                            Await _Task_Atual_Carregando_Operacoes

                            ' A newer selection took this one's place while waiting
                            If _Proxima_Classe_Carregar_Operacoes IsNot Imposto Then
                                Exit Sub
                            End If

                        End If

                        _Task_Atual_Carregando_Operacoes = Carrega_Operacoes_Menu_Lateral(Classe, Lista, Imposto)

                        Await _Task_Atual_Carregando_Operacoes

                        ' Cleared after this load ends, unless a newer selection is already waiting.
                        If _Proxima_Classe_Carregar_Operacoes Is Imposto Then
                            _Proxima_Classe_Carregar_Operacoes = Nothing
                        End If

                    End If

                End If

            End If

        End If

    End Sub

#End Region

End Class

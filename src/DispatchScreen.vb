' Dispatches the transports picked in the vehicle list. Despachar shows a circular wait indicator,
' gathers the Ordem of each selected View_Transporte_Proprio and asks Controlador whether every
' one already has an NF-e. If any lacks one, the indicator is hidden and a warning dialog is
' shown. Otherwise the count is logged and Controlador.Inicia_Despacho receives the list.
Imports System.ComponentModel
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Partial Public Class DispatchScreen
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged

    Public Async Sub Despachar()
        _Espera_Circular = New Espera_Circular With {.Focusable = False, .IsTabStop = False}
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Grid_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, False, Nothing)

        ' An empty selection gives an empty list, which is still passed to the NF-e check.
        Dim vSequencias As New List(Of Integer)(ListBox_Veiculos.SelectedItems.Cast(Of View_Transporte_Proprio)().Select(Function(vTransporte) vTransporte.Ordem))

        Controlador.Pesquisar_Sincrono()

        If Not Await Controlador.Tem_Todas_NFes(vSequencias) Then
            If _Espera_Circular IsNot Nothing Then
                Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 200, 0, True, Nothing, False, Nothing)
                _Espera_Circular = Nothing
            End If
            Dim vDialogo As New Dialogo(Grid_Raiz, Tela_Em_Si, "Atenção", "É preciso emitir NF-e de todas as Saídas em transporte antes de despachar.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Despachar, False, "", True, False)
            Exit Sub
        End If

        Grava_Log("Iniciou despacho de " & vSequencias.Count & " transporte(s).", Funcoes_Util_Dados.Tipo_Log.Despacho)
        Controlador.Inicia_Despacho(vSequencias)
    End Sub

End Class

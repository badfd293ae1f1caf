Imports System.Windows.Controls
Imports JaltaRioControls

''' <summary>
''' What every basic search panel has (see Tela_Busca_Basicos(Of T, T2)): its header, text box,
''' list and buttons; Fechou_Janela when it closes without a choice.
''' </summary>
Public MustInherit Class Tela_Busca_Basicos
    Inherits UserControl

    Public Event Fechou_Janela()

    Public ReadOnly Property Botoes_Cabecalho As New JaltaRioCabecalho
    Public ReadOnly Property Lista_Cadastrados As New JaltaRioDataGrid
    Public ReadOnly Property B_Selecionar As New JaltaRioButton
    Public ReadOnly Property B_Cancelar As New JaltaRioButton
    Public ReadOnly Property Texto_Busca As New JaltaRioTextBox

    ''' <summary>The panel's search text box (Texto_Busca), as the filters of a search call it to search again.</summary>
    Public ReadOnly Property Buscar As JaltaRioTextBox
        Get
            Return Texto_Busca
        End Get
    End Property

    ''' <summary>Searches again with the current text and filters.</summary>
    Public MustOverride Sub Pesquisar()

    ''' <summary>Hands the selected rows on and closes.</summary>
    Public MustOverride Sub Selecionar()

    ''' <summary>Closes without a choice.</summary>
    Public MustOverride Sub Cancelar()

    Protected Sub Avisar_Fechou_Janela()
        RaiseEvent Fechou_Janela()
    End Sub

End Class

' Adapts the NF-e sending screen to NFC-e documents by passing the NFCe document identifier to the
' base constructor. Danfe creation is left entirely to the base class.
Imports System.Data.Entity
Imports System.Windows.Controls
Imports S9_Classes
Imports Xceed.Wpf.DataGrid
Imports S9_Ambiente
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Recursos
Imports JaltaRioControls
Imports S9_Funcoes
Imports JaltaRio_Funcoes

Public Class Tela_Enviar_NFCe_Fiscal
    Inherits Tela_Enviar_NFe

    Public Sub New(ByVal Container_Raiz As Grid, ByVal Container_Desabilitar As Grid)
        MyBase.New(Container_Raiz, Container_Desabilitar, Enumerador.Movimento.Identificacao_Documento.NFCe)
    End Sub

    Protected Overrides Function Instanciar_Danfe() As IClasse_Danfe
        Return MyBase.Instanciar_Danfe()
    End Function

    ''' <summary>
    ''' Clicking Danfe here only moves focus to the back button.
    ''' </summary>
    Private Sub B_Danfe_Click() Handles B_Danfe.Click
        B_Voltar.Focus()
    End Sub
End Class

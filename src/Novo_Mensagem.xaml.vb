' Saves the message being written as a draft. The editor's document is converted to RTF and to
' plain text, both are stored on the message, the message is passed to the controller, and a
' dialog reports the outcome.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados


Partial Public Class UC_Escritorio_Mensagem_Nova_Mensagem
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged

    Private Async Sub B_Gravar_Rascunho_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Both forms are set before saving, so the draft keeps its formatting along with a
            ' plain-text copy.
            Me.Mensagem.Texto_RTF = Me.RichText_Mensagem.Document.ToRTFString
            Me.Mensagem.Texto = Me.RichText_Mensagem.Document.ToTXTString

            Await Me.Controlador.Gravar_Rascunho(Me.Mensagem)

            Dialogo.Exibir(Me.Grid_Raiz, Me.Tela_Em_Si, "Atenção", "Mensagem gravada como rascunho.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Gravar)
        Catch ex As Exception
            ' A failure in either the conversion or the save shows its message in the same dialog.
            Dialogo.Exibir(Me.Grid_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Me.B_Gravar)
        End Try
    End Sub


End Class

' Lets the user pick a SAT signature file, stores its text on the parent screen's controller row,
' then sends it to the SAT device on a worker thread. The device's return code and message, or any
' error text, is shown in a dialog marshalled back to the UI thread. The parent screen is found
' lazily in the visual tree and cached.
Imports System.IO
Imports System.Windows
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_Parametros_Filial_SAT

#Region "Propriedade"
    Private _Tela_Pai As Tela_Parametros_Filial
    Private Property Tela_Pai As Tela_Parametros_Filial
        Get
            If _Tela_Pai Is Nothing Then
                ' If no matching ancestor is found, the field stays Nothing and the lookup is
                ' retried on the next access.
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Parametros_Filial)(Me)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Parametros_Filial)
            _Tela_Pai = value
        End Set
    End Property
#End Region

#Region "Procedimentos"

    Private Sub B_Carregar_Assinatura_Click(sender As Object, e As RoutedEventArgs) Handles B_Carregar_Assinatura.Click
        ' Reading Tela_Pai here fills _Tela_Pai, which the next lines and Associar_Assinatura use
        ' directly.
        Tela_Pai.DChecker.PreviewEventos()
        Using abrir As New System.Windows.Forms.OpenFileDialog() With {.Filter = "Assinatura SAT (*.ST9)| *.ST9", .Multiselect = False}
            If abrir.ShowDialog() = Forms.DialogResult.OK Then
                Using leitor As New StreamReader(abrir.OpenFile())
                    _Tela_Pai.Controlador.Linha.SAT_Assinatura = leitor.ReadToEnd
                    Executar_Associar()
                End Using
            End If
        End Using
    End Sub

    Private Async Sub Executar_Associar()
        ' Task.Run keeps the device call off the UI thread.
        Await Task.Run(AddressOf Associar_Assinatura)
    End Sub

    Private Sub Associar_Assinatura()
        Dim Retorno As New SAT_Retorno_Associar_Assinatura
        Try
            ' Joins the developer CNPJ with the digits of the branch CNPJ, e.g.
            ' "12.345.678/0001-90" contributes "12345678000190".
            Dim CNPJ_Software_House As String = Ambiente.SAT.CNPJ_Desenvolvedor & Extensoes_String.Somente_Numeros(Ambiente.Filial_Atual.Instancia.CNPJ)
            Dim Dispositivo As New Dispositivo_SAT
            If IsNothing(Dispositivo.Controlador_Parametros_SAT) Then
                Throw New Exception("Configure um dispositivo S@T em Movimento / S@T / Parâmetros S@T.")
            End If
            Retorno = Dispositivo.Associar_Assinatura(CNPJ_Software_House, _Tela_Pai.Controlador.Linha.SAT_Assinatura)
            ' This code runs on a worker thread, so the dialog is queued onto the control's
            ' dispatcher.
            Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                      Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção",
                                                     Retorno.Codigo & " - " & Retorno.Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, B_Carregar_Assinatura)
                                                  End Sub))

        Catch ex As Exception
            Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                      Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção",
                                                     ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, B_Carregar_Assinatura)
                                                  End Sub))

        End Try
    End Sub
#End Region

End Class

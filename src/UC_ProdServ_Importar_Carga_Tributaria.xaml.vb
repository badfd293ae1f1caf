Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports System.Windows
Imports System.Windows.Controls

Public Class UC_ProdServ_Importar_Carga_Tributaria

    Public ReadOnly Property Tela_Pai As Tela_Atualizar_Carga_Tributaria
        Get
            ' Cached per instance once found. While the lookup returns Nothing it is retried on
            ' every access, but the first parent found is kept even if the control moves.
            Static tl_atualizar As Tela_Atualizar_Carga_Tributaria
            If tl_atualizar Is Nothing Then
                tl_atualizar = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Atualizar_Carga_Tributaria)(Me, Nothing)
            End If
            Return tl_atualizar
        End Get
    End Property

    Private Sub Button_Carregar_Arquivo_Click(sender As Object, e As RoutedEventArgs) Handles Button_Carregar_Arquivo.Click
        Dim open_File = New System.Windows.Forms.OpenFileDialog()
        open_File.Filter = "XML|*.xml"
        open_File.Multiselect = False
        If open_File.ShowDialog() <> Forms.DialogResult.None Then
            ' Skipping an empty FileName keeps the current path when no file was chosen.
            If Not String.IsNullOrEmpty(open_File.FileName) Then
                caminha_arquivo.Text = open_File.FileName
            End If
        End If
    End Sub

    Private Sub UC_ProdServ_Importar_Carga_Tributaria_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the control re-enters the visual tree. This flag limits the
        ' focus move to the first load.
        Static foi_executado As Boolean = False
        If foi_executado Then Exit Sub
        foi_executado = True
        MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))
    End Sub


    Private Sub B_Cancelar_Click(sender As Object, e As RoutedEventArgs) Handles B_Cancelar.Click
        ' Resolved before hiding so the callback can return focus to the parent's execute button.
        Dim Button = Tela_Pai.B_Executar
        Ocultar_Tela(Me, 300, 0, True, Sub() Button.Focus(), False, Nothing)
    End Sub

    Private Async Sub Importar()

        Dim Retorno = Await ArquivoCargaTributaria.InsertAsync(caminha_arquivo.Text)

        Dim Message As String = ""
        Dim Anchor As Control = Caminha_Arquivo
        ' Failures come back in Ex. The error dialog anchors to the path box and the success
        ' dialog to B_Ok.
        If retorno.Ex IsNot Nothing Then
            Message = retorno.Ex.Message
        End If

        If Not String.IsNullOrEmpty(Message) Then
            Dialogo.Exibir(tela_Pai.Tela_Raiz, Tela_Em_Si,
                       "Atenção",
                       Message, ,
                       , , , ,
                       , Anchor)
        Else
            Dialogo.Exibir(tela_Pai.Tela_Raiz, Tela_Em_Si,
                       "Atenção",
                       "Cargas Tributárias importadas com sucesso!", ,
                       , , , ,
                       , B_Ok)
        End If

    End Sub

    Private Sub B_Ok_Click(sender As Object, e As RoutedEventArgs) Handles B_Ok.Click
        Importar()
    End Sub
End Class

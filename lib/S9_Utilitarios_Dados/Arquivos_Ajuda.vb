Imports System.IO

''' <summary>
''' Opens the help of a screen (F1). The help files lie in the Ajuda folder beside the program,
''' each named after the screen (its Tela_Origem_Logs member): Ajuda\Tela_Cidades.chm, .pdf,
''' .htm, .html or .txt. Without one, the general help file Ajuda\Ajuda.chm opens at the
''' screen's topic.
''' </summary>
Public Module Arquivos_Ajuda

    Private ReadOnly Extensoes As String() = {".chm", ".pdf", ".htm", ".html", ".txt"}

    Public ReadOnly Property Pasta_Ajuda As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Ajuda")
        End Get
    End Property

    ''' <summary>
    ''' The help file of the screen, or Nothing when there is none.
    ''' </summary>
    Public Function Arquivo_Ajuda(Tela As [Enum]) As String
        If Tela Is Nothing Then Return Nothing
        For Each Extensao In Extensoes
            Dim Arquivo = Path.Combine(Pasta_Ajuda, Tela.ToString() & Extensao)
            If File.Exists(Arquivo) Then Return Arquivo
        Next
        Return Nothing
    End Function

    Public Sub Abrir_Ajuda(Tela As [Enum])
        Dim Arquivo = Arquivo_Ajuda(Tela)
        If Arquivo IsNot Nothing Then
            Process.Start(New ProcessStartInfo(Arquivo) With {.UseShellExecute = True})
            Exit Sub
        End If

        Dim Geral = Path.Combine(Pasta_Ajuda, "Ajuda.chm")
        If File.Exists(Geral) Then
            System.Windows.Forms.Help.ShowHelp(Nothing, Geral, System.Windows.Forms.HelpNavigator.KeywordIndex, If(Tela Is Nothing, "", Tela.ToString()))
            Exit Sub
        End If

        System.Windows.MessageBox.Show("Não há ajuda disponível para esta tela.", "Ajuda", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
    End Sub

End Module

Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>Helpers of the screens' pictures.</summary>
Public Module Utilidades

    ''' <summary>
    ''' Shows a picture that is still being read (a task giving an image, its bytes or its JPEG text) in Imagem, at most
    ''' Porcentagem_Altura_Maxima of the height of Grid_Alvo; Grid_Alvo is shown only when there is a picture. A picture
    ''' that cannot be read leaves both hidden.
    ''' </summary>
    Public Async Function Tentar_Exibir_Imagem(Foto As Task, Imagem As Image, Porcentagem_Altura_Maxima As Double,
                                                     Optional Grid_Alvo As FrameworkElement = Nothing) As Task
        Dim Fonte As ImageSource = Nothing
        Try
            Await Foto
            Dim Resultado = Foto.GetType().GetProperty("Result")
            Dim Valor As Object = If(Resultado Is Nothing, Nothing, Resultado.GetValue(Foto))
            Fonte = TryCast(Valor, ImageSource)
            If Fonte Is Nothing AndAlso Valor IsNot Nothing Then
                Fonte = TryCast(New Conversor_Bytes_Para_Image().Convert(Valor, GetType(ImageSource), Nothing, Nothing), ImageSource)
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.TraceWarning("Foto não exibida: {0}", ex.Message)
        End Try
        If Imagem Is Nothing Then Exit Function
        Imagem.Source = Fonte
        Imagem.Visibility = If(Fonte Is Nothing, Visibility.Collapsed, Visibility.Visible)
        If Grid_Alvo IsNot Nothing Then
            Grid_Alvo.Visibility = Imagem.Visibility
            Dim Pai As FrameworkElement = TryCast(VisualTreeHelper.GetParent(Grid_Alvo), FrameworkElement)
            Dim Altura As Double = If(Pai IsNot Nothing AndAlso Pai.ActualHeight > 0, Pai.ActualHeight, Grid_Alvo.ActualHeight)
            If Altura > 0 AndAlso Porcentagem_Altura_Maxima > 0 Then Imagem.MaxHeight = Altura * Porcentagem_Altura_Maxima
        End If
    End Function

End Module

' Builds a print preview of a TXTextControl document and shows it in Visualizador. The constructor
' stores the control and builds the preview at once. Each page is rendered to a GDI bitmap and
' converted to a WPF image through a GDI handle and a JPEG re-encode. Each image goes on a
' FixedPage sized to the printable area of the print queue, with width and height swapped for
' landscape sections. On first load the viewer's find toolbar host is collapsed.
Imports Xceed.Wpf.DataGrid.Export
Imports System.Printing
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media.Imaging
Imports TXTextControl.WPF
Imports JaltaRioControls
Imports S9_Funcoes.Modulo_Animacoes

Public Class Tela_Ver_Impressao
    Inherits JaltaRioTela_Acoplavel

    Private _Controle As TextControl

#Region "Compilação"
    Public Sub New(ByVal Controle As TextControl)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _Controle = Controle
        ' Runs inside the constructor, so the preview reflects the control's pages at construction
        ' time and is not rebuilt later.
        Prepara_Impressao()
    End Sub

    Private Declare Function DeleteObject Lib "gdi32" (ByVal hObject As IntPtr) As Boolean

    Private Function GetBitmapSource(ByVal _image As System.Drawing.Bitmap) As BitmapSource

        ' GetHbitmap creates a separate GDI bitmap handle, so the Finally frees it with
        ' DeleteObject even when the conversion throws; without this each rendered page would leak
        ' a GDI handle.
        Dim hBitmap As IntPtr = _image.GetHbitmap()
        Try
            Return System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(
                hBitmap,
                IntPtr.Zero,
                Int32Rect.Empty,
                System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions)
        Finally
            DeleteObject(hBitmap)
        End Try
    End Function

    Public Shared Function BitmapSourceToBitmapImage(ByVal bitmapSource As BitmapSource) As BitmapImage
        ' Re-encodes the pixels as JPEG into memory so the BitmapImage holds its own copy of the
        ' data, detached from the interop source; JPEG is lossy, so the preview is compressed.
        Dim encoder = New JpegBitmapEncoder()
        Dim memoryStream = New MemoryStream()
        Dim bitmapImage = New BitmapImage()

        encoder.Frames.Add(BitmapFrame.Create(bitmapSource))
        encoder.Save(memoryStream)

        bitmapImage.BeginInit()
        ' The image reads from a new stream over a copied byte array, so closing memoryStream
        ' below does not touch the image's source.
        bitmapImage.StreamSource = New MemoryStream(memoryStream.ToArray())
        bitmapImage.EndInit()

        memoryStream.Close()

        Return bitmapImage
    End Function

    Private Sub Prepara_Impressao()
        Dim pd = New PrintDialog()

        Try
            ' If the default queue cannot be obtained, the exception is ignored and the dialog
            ' keeps its own printable-area values.
            pd.PrintQueue = LocalPrintServer.GetDefaultPrintQueue()
        Catch ex As Exception

        End Try

        Dim fd = New FixedDocument()
        ' Every page starts from this portrait size; for example, an 816 by 1056 area yields
        ' landscape pages 1056 wide and 816 high.
        fd.DocumentPaginator.PageSize = New Size(pd.PrintableAreaWidth, pd.PrintableAreaHeight)
        For Each p As TXTextControl.Page In _Controle.GetPages()
            Dim fp = New FixedPage()

            If _Controle.Sections(p.Section).Format.Landscape Then
                fp.Width = fd.DocumentPaginator.PageSize.Height
                fp.Height = fd.DocumentPaginator.PageSize.Width
            Else
                fp.Width = fd.DocumentPaginator.PageSize.Width
                fp.Height = fd.DocumentPaginator.PageSize.Height
            End If

            Try
                ' Renders the page at 100 percent scale with only its visible content.
                Dim img As System.Drawing.Bitmap = p.GetImage(100, TXTextControl.Page.PageContent.Visible)
                Dim _bmSource As BitmapSource
                Dim _bmImage As BitmapImage
                Dim imageControl As System.Windows.Controls.Image

                _bmSource = GetBitmapSource(img)
                ' The GDI Bitmap is disposed as soon as the BitmapSource exists, since only the
                ' WPF copy is used afterwards.
                img.Dispose()
                _bmImage = BitmapSourceToBitmapImage(_bmSource)

                imageControl = New System.Windows.Controls.Image

                imageControl.Source = _bmImage

                fp.Children.Add(imageControl)

                Dim pc = New PageContent()
                ' The FixedPage is attached to its PageContent through the IAddChild interface.
                DirectCast(pc, System.Windows.Markup.IAddChild).AddChild(fp)

                fd.Pages.Add(pc)
            Catch ex As Exception
                Throw ex
            End Try
        Next

        Visualizador.Document = fd
    End Sub

    Private Sub Tela_Ver_Impressao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Static keeps the flag across calls, so the template lookup runs only on the first Loaded
        ' event even if the control is loaded again.
        Static ComponentesAjustados As Boolean = False

        If ComponentesAjustados Then Exit Sub
        ComponentesAjustados = True

        ' Looks up the named part in the viewer's applied template and hides it.
        Dim Botao = DirectCast(Visualizador.Template.FindName("PART_FindToolBarHost", Visualizador), ContentControl)
        Botao.Visibility = Visibility.Collapsed

    End Sub


#End Region

End Class

Imports System.Runtime.InteropServices

''' <summary>
''' Sends a printer's own commands (a label printer's language) to a printer as they are, past the page layout of the
''' system's printing (the spooler's RAW data type).
''' </summary>
Friend Module Impressora_Direta

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
    Private Class DOC_INFO_1
        Public pDocName As String
        Public pOutputFile As String
        Public pDatatype As String
    End Class

    <DllImport("winspool.drv", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Function OpenPrinter(pPrinterName As String, ByRef phPrinter As IntPtr, pDefault As IntPtr) As Boolean
    End Function
    <DllImport("winspool.drv", SetLastError:=True)>
    Private Function ClosePrinter(hPrinter As IntPtr) As Boolean
    End Function
    <DllImport("winspool.drv", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Private Function StartDocPrinter(hPrinter As IntPtr, Level As Integer, <[In]> pDocInfo As DOC_INFO_1) As Integer
    End Function
    <DllImport("winspool.drv", SetLastError:=True)>
    Private Function EndDocPrinter(hPrinter As IntPtr) As Boolean
    End Function
    <DllImport("winspool.drv", SetLastError:=True)>
    Private Function StartPagePrinter(hPrinter As IntPtr) As Boolean
    End Function
    <DllImport("winspool.drv", SetLastError:=True)>
    Private Function EndPagePrinter(hPrinter As IntPtr) As Boolean
    End Function
    <DllImport("winspool.drv", SetLastError:=True)>
    Private Function WritePrinter(hPrinter As IntPtr, pBytes As Byte(), dwCount As Integer, ByRef dwWritten As Integer) As Boolean
    End Function

    ''' <summary>Writes Comandos (in the printer's code page, Latin-1) to the printer Impressora (the system's default when empty).</summary>
    Public Sub Enviar(Impressora As String, Documento As String, Comandos As String)
        If String.IsNullOrEmpty(Impressora) Then Impressora = New Printing.LocalPrintServer().DefaultPrintQueue.FullName
        Dim Bytes = Text.Encoding.GetEncoding(28591).GetBytes(Comandos)
        Dim Handle As IntPtr
        If Not OpenPrinter(Impressora, Handle, IntPtr.Zero) Then Throw New InvalidOperationException("Não foi possível abrir a impressora '" & Impressora & "'.")
        Try
            If StartDocPrinter(Handle, 1, New DOC_INFO_1 With {.pDocName = Documento, .pDatatype = "RAW"}) = 0 Then Throw New InvalidOperationException("A impressora '" & Impressora & "' recusou o documento.")
            Try
                StartPagePrinter(Handle)
                Dim Escritos As Integer
                If Not WritePrinter(Handle, Bytes, Bytes.Length, Escritos) OrElse Escritos <> Bytes.Length Then Throw New InvalidOperationException("Falha ao enviar à impressora '" & Impressora & "'.")
                EndPagePrinter(Handle)
            Finally
                EndDocPrinter(Handle)
            End Try
        Finally
            ClosePrinter(Handle)
        End Try
    End Sub

End Module

Imports System.Runtime.CompilerServices
Imports System.Windows.Documents

''' <summary>The text of a rich text document as RTF or as plain text, as the message screens keep it.</summary>
Public Module Extensoes_FlowDocument

    ''' <summary>The document written in RTF.</summary>
    <Extension()>
    Public Function ToRTFString(Documento As FlowDocument) As String
        If Documento Is Nothing Then Return ""
        Using Fluxo As New IO.MemoryStream
            Dim Intervalo As New TextRange(Documento.ContentStart, Documento.ContentEnd)
            Intervalo.Save(Fluxo, System.Windows.DataFormats.Rtf)
            Return System.Text.Encoding.Default.GetString(Fluxo.ToArray()).Trim()
        End Using
    End Function

    ''' <summary>The document's plain text.</summary>
    <Extension()>
    Public Function ToTXTString(Documento As FlowDocument) As String
        If Documento Is Nothing Then Return ""
        Return New TextRange(Documento.ContentStart, Documento.ContentEnd).Text.TrimEnd()
    End Function

End Module

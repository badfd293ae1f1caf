Imports System.Text

' Part of the stand-in for TX Text Control: reads the text of a Word 97-2003 document (.doc), a compound file whose
' WordDocument stream's piece table (in its table stream) places the pieces of the text; a .doc that holds RTF or plain
' text is read as such. Each paragraph mark starts a paragraph.
Friend NotInheritable Class Importacao_Word_97

    Private Sub New()
    End Sub

    Friend Shared Function Texto(Dados As Byte()) As String
        If Dados.Length < 512 OrElse BitConverter.ToUInt64(Dados, 0) <> &HE11AB1A1E011CFD0UL Then Return Nothing
        Dim Documento = Fluxo(Dados, "WordDocument")
        Dim Marcas = BitConverter.ToUInt16(Documento, &HA)
        Dim Tabela = Fluxo(Dados, If((Marcas And &H200) <> 0, "1Table", "0Table"))
        Dim Posicao = BitConverter.ToInt32(Documento, &H1A2)
        While Tabela(Posicao) = 1
            Posicao += 3 + BitConverter.ToInt16(Tabela, Posicao + 1)
        End While
        Dim Pecas = (BitConverter.ToInt32(Tabela, Posicao + 1) - 4) \ 12
        Posicao += 5
        Dim Resultado As New StringBuilder()
        For Peca = 0 To Pecas - 1
            Dim Tamanho = BitConverter.ToInt32(Tabela, Posicao + 4 * (Peca + 1)) - BitConverter.ToInt32(Tabela, Posicao + 4 * Peca)
            Dim Fc = BitConverter.ToUInt32(Tabela, Posicao + 4 * (Pecas + 1) + 8 * Peca + 2)
            If (Fc And &H40000000UI) <> 0 Then
                Resultado.Append(Encoding.GetEncoding(1252).GetString(Documento, CInt((Fc And &H3FFFFFFFUI) \ 2), Tamanho))
            Else
                Resultado.Append(Encoding.Unicode.GetString(Documento, CInt(Fc), 2 * Tamanho))
            End If
        Next
        Return New String(Resultado.ToString().Where(Function(C) C >= " "c OrElse C = vbTab OrElse C = vbCr).ToArray()).TrimEnd(ChrW(13)).Replace(vbCr, vbLf)
    End Function

    ''' <summary>The content of the compound file's stream of that name (its sectors, or its mini sectors when small).</summary>
    Private Shared Function Fluxo(Dados As Byte(), Nome As String) As Byte()
        Dim Setor = 1 << BitConverter.ToUInt16(Dados, &H1E), Mini = 1 << BitConverter.ToUInt16(Dados, &H20)
        Dim Tabela_Setores As New List(Of Integer)
        Dim Setores_Tabela As New List(Of Integer)
        For Indice = 0 To 108
            Setores_Tabela.Add(BitConverter.ToInt32(Dados, &H4C + 4 * Indice))
        Next
        Dim Extra = BitConverter.ToInt32(Dados, &H44)
        While Extra >= 0
            For Indice = 0 To Setor \ 4 - 2
                Setores_Tabela.Add(BitConverter.ToInt32(Dados, (Extra + 1) * Setor + 4 * Indice))
            Next
            Extra = BitConverter.ToInt32(Dados, (Extra + 1) * Setor + Setor - 4)
        End While
        For Each S In Setores_Tabela.Where(Function(N) N >= 0)
            For Indice = 0 To Setor \ 4 - 1
                Tabela_Setores.Add(BitConverter.ToInt32(Dados, (S + 1) * Setor + 4 * Indice))
            Next
        Next
        Dim Diretorio = Cadeia(Dados, Tabela_Setores, BitConverter.ToInt32(Dados, &H30), Setor, Setor)
        Dim Tabela_Mini = Cadeia(Dados, Tabela_Setores, BitConverter.ToInt32(Dados, &H3C), Setor, Setor)
        Dim Mini_Setores = Enumerable.Range(0, Tabela_Mini.Length \ 4).Select(Function(I) BitConverter.ToInt32(Tabela_Mini, 4 * I)).ToList()
        Dim Raiz = Cadeia(Dados, Tabela_Setores, BitConverter.ToInt32(Diretorio, &H74), Setor, Setor)
        For Entrada = 0 To Diretorio.Length \ 128 - 1
            Dim Base = 128 * Entrada
            Dim Tamanho_Nome = Math.Max(0, BitConverter.ToUInt16(Diretorio, Base + &H40) - 2)
            If Encoding.Unicode.GetString(Diretorio, Base, Tamanho_Nome) <> Nome Then Continue For
            Dim Inicio = BitConverter.ToInt32(Diretorio, Base + &H74), Tamanho = BitConverter.ToInt32(Diretorio, Base + &H78)
            Dim Conteudo = If(Tamanho < BitConverter.ToInt32(Dados, &H38),
                              Cadeia(Raiz, Mini_Setores, Inicio, Mini, 0),
                              Cadeia(Dados, Tabela_Setores, Inicio, Setor, Setor))
            Array.Resize(Conteudo, Tamanho)
            Return Conteudo
        Next
        Throw New ArgumentException("The Word document has no " & Nome & " stream.")
    End Function

    ''' <summary>The sectors of a chain, from Inicio, joined (a sector N lies at Deslocamento + N * Tamanho).</summary>
    Private Shared Function Cadeia(Dados As Byte(), Tabela As List(Of Integer), Inicio As Integer, Tamanho As Integer, Deslocamento As Integer) As Byte()
        Dim Saida As New IO.MemoryStream()
        Dim Atual = Inicio
        While Atual >= 0 AndAlso Atual < Tabela.Count AndAlso Deslocamento + Atual * Tamanho + Tamanho <= Dados.Length
            Saida.Write(Dados, Deslocamento + Atual * Tamanho, Tamanho)
            Atual = Tabela(Atual)
        End While
        Return Saida.ToArray()
    End Function

End Class

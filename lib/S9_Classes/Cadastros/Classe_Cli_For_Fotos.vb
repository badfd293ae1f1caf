Imports System.Windows.Media
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The photo of a customer/supplier (table Cli_For_Fotos): Acha_Foto_CliFor reads it into Linha
''' and gives it as an image; Gravar writes Linha (deletes it when its photo was cleared).
''' </summary>
Public Class Classe_Cli_For_Fotos
    Inherits S9Classe_Dados(Of Cli_For_Fotos)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Nova_Linha()
    End Sub

    ''' <summary>
    ''' Reads the photo of the customer/supplier Ordem_Cli_For into Linha (a new, empty one when it
    ''' has none) and gives it as an image (Nothing when there is none).
    ''' </summary>
    Public Function Acha_Foto_CliFor(Ordem_Cli_For As Integer) As ImageSource
        If Ordem_Cli_For = 0 OrElse Not Acha1(Function(F) F.Ordem_Cli_For = Ordem_Cli_For, Nothing, True) Then
            Nova_Linha()
            Linha.Ordem_Cli_For = Ordem_Cli_For
        End If
        Return Imagem(Linha.Foto)
    End Function

    ''' <summary>The image of a JPEG given as base 64 text (Nothing for none).</summary>
    Public Shared Function Imagem(Foto As String) As ImageSource
        If String.IsNullOrWhiteSpace(Foto) Then Return Nothing
        Return DirectCast(New ImageSourceConverter().ConvertFrom(Convert.FromBase64String(Foto)), ImageSource)
    End Function

    ''' <summary>Writes the photo of Linha for the customer/supplier Ordem_Cli_For; a cleared photo is deleted.</summary>
    Public Sub Gravar(Ordem_Cli_For As Integer)
        If Linha Is Nothing OrElse Ordem_Cli_For = 0 Then Exit Sub
        Linha.Ordem_Cli_For = Ordem_Cli_For
        If String.IsNullOrWhiteSpace(Linha.Foto) Then
            If Linha.Ordem <> 0 Then Apagar_Linha()
            Nova_Linha()
            Linha.Ordem_Cli_For = Ordem_Cli_For
        Else
            Gravar_Linha()
        End If
    End Sub

    ''' <summary>Reads the photo of the customer/supplier given without holding the screen: its bytes, Nothing when it has none.</summary>
    Public Function Buscar_FotoAsync(Cli_For As Cli_For) As Task(Of Byte())
        Dim Ordem = If(Cli_For Is Nothing, 0, Cli_For.Ordem)
        Return Task.Run(Function() As Byte()
                            If Ordem = 0 Then Return Nothing
                            Using Contexto As New S9DbContext(S9DbContext.Conexao)
                                Dim Foto = Contexto.Set(Of Cli_For_Fotos)().Where(Function(F) F.Ordem_Cli_For = Ordem).Select(Function(F) F.Foto).FirstOrDefault()
                                Return If(String.IsNullOrWhiteSpace(Foto), Nothing, Convert.FromBase64String(Foto))
                            End Using
                        End Function)
    End Function

End Class

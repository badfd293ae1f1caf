Imports System.IO
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The five pictures of a product (Prod_Serv_Fotos rows of Ordem_Prod_Serv, Posicao 0 the main one), the photos tab
''' of the product register and the product pictures of the movement screens: Foto holds each one as Base64,
''' Foto_Source as an image to show; the changes are written with the product (Gravar_Fotos).
''' </summary>
Public Class Classe_ProdServ_Fotos
    Inherits S9Classe_Dados(Of Prod_Serv_Fotos)

    Public Const Quantidade_Fotos As Integer = 5

    Private ReadOnly _Fotos(Quantidade_Fotos - 1) As String
    Private ReadOnly _Tamanhos(Quantidade_Fotos - 1) As Object
    Private ReadOnly _Imagens(Quantidade_Fotos - 1) As ImageSource
    Private ReadOnly _Alteradas(Quantidade_Fotos - 1) As Boolean
    Private ReadOnly _Fotos_Das_Imagens As New Dictionary(Of ImageSource, String)

    Public Sub New(Ordem_Prod_Serv As Integer)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Me.Ordem_Prod_Serv = Ordem_Prod_Serv
    End Sub

    ''' <summary>The product of the pictures.</summary>
    Public Property Ordem_Prod_Serv As Integer

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem = Ordem_Prod_Serv
        Return Contexto_Pesquisa.Set(Of Prod_Serv_Fotos)().Where(Function(F) F.Ordem_Prod_Serv = Ordem).OrderBy(Function(F) F.Posicao)
    End Function

    ''' <summary>Reads the pictures of the product into their places.</summary>
    Public Overrides Sub Pesquisar()
        MyBase.Pesquisar()
        For Posicao = 0 To Quantidade_Fotos - 1
            _Fotos(Posicao) = Nothing
            _Imagens(Posicao) = Nothing
            _Tamanhos(Posicao) = Nothing
            _Alteradas(Posicao) = False
        Next
        For Each Linha_Foto In Lista.OfType(Of Prod_Serv_Fotos)()
            If Linha_Foto.Posicao < 0 OrElse Linha_Foto.Posicao >= Quantidade_Fotos Then Continue For
            _Fotos(Linha_Foto.Posicao) = Linha_Foto.Foto
            _Tamanhos(Linha_Foto.Posicao) = If(Linha_Foto.Foto Is Nothing, Nothing, CObj(CLng(Linha_Foto.Foto.Length) * 3 \ 4))
        Next
    End Sub

    ''' <summary>The picture of a place as Base64 (Nothing: none); setting Nothing removes it.</summary>
    Public Property Foto(Posicao As Integer) As String
        Get
            Return _Fotos(Posicao)
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then value = Nothing
            _Fotos(Posicao) = value
            _Imagens(Posicao) = Nothing
            _Tamanhos(Posicao) = If(value Is Nothing, Nothing, CObj(CLng(value.Length) * 3 \ 4))
            _Alteradas(Posicao) = True
        End Set
    End Property

    ''' <summary>
    ''' The picture of a place as an image to show (Nothing: none). Set with the bytes of an image file, with an
    ''' image read here before (to put it back) or with Nothing (to take it away).
    ''' </summary>
    Public Property Foto_Source(Posicao As Integer) As Object
        Get
            If _Imagens(Posicao) Is Nothing AndAlso _Fotos(Posicao) IsNot Nothing Then
                _Imagens(Posicao) = Criar_Imagem(Convert.FromBase64String(_Fotos(Posicao)))
                _Fotos_Das_Imagens(_Imagens(Posicao)) = _Fotos(Posicao)
            End If
            Return _Imagens(Posicao)
        End Get
        Set(value As Object)
            If TypeOf value Is Byte() Then
                Foto(Posicao) = Convert.ToBase64String(DirectCast(value, Byte()))
            ElseIf TypeOf value Is ImageSource AndAlso _Fotos_Das_Imagens.ContainsKey(DirectCast(value, ImageSource)) Then
                Foto(Posicao) = _Fotos_Das_Imagens(DirectCast(value, ImageSource))
                _Imagens(Posicao) = DirectCast(value, ImageSource)
            ElseIf value Is Nothing Then
                Foto(Posicao) = Nothing
            Else
                Throw New ArgumentException("Imagem não reconhecida.")
            End If
        End Set
    End Property

    ''' <summary>The size in bytes of the picture of a place (Nothing: none).</summary>
    Public Property Foto_Tamanho(Posicao As Integer) As Object
        Get
            Return _Tamanhos(Posicao)
        End Get
        Set(value As Object)
            _Tamanhos(Posicao) = value
        End Set
    End Property

    ''' <summary>Marks the stored picture of a place to be deleted when the pictures are written.</summary>
    Public Sub Remove_Foto(Posicao As Integer)
        _Alteradas(Posicao) = True
    End Sub

    ''' <summary>Asks for an image file and puts it in the place; False when none was chosen.</summary>
    Public Function Escolher_Foto(Posicao As Integer) As Task(Of Boolean)
        Dim Dialogo As New Microsoft.Win32.OpenFileDialog With {
            .Title = "Escolher foto",
            .Filter = "Imagens|*.jpg;*.jpeg;*.png;*.bmp;*.gif|Todos os arquivos|*.*"}
        If Dialogo.ShowDialog() <> True Then Return Task.FromResult(False)
        Foto_Source(Posicao) = File.ReadAllBytes(Dialogo.FileName)
        Return Task.FromResult(True)
    End Function

    ''' <summary>Writes the pictures changed: a place with a picture keeps one row, an empty place none.</summary>
    Public Sub Gravar_Fotos()
        If Not _Alteradas.Contains(True) Then Exit Sub
        Dim Produto = Ordem_Prod_Serv
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Gravadas = Contexto.Set(Of Prod_Serv_Fotos)().Where(Function(F) F.Ordem_Prod_Serv = Produto).ToList()
            For Posicao = 0 To Quantidade_Fotos - 1
                If Not _Alteradas(Posicao) Then Continue For
                Dim Local = Posicao
                Dim Gravada = Gravadas.FirstOrDefault(Function(F) F.Posicao = Local)
                If _Fotos(Posicao) Is Nothing Then
                    If Gravada IsNot Nothing Then Contexto.Set(Of Prod_Serv_Fotos)().Remove(Gravada)
                ElseIf Gravada Is Nothing Then
                    Contexto.Set(Of Prod_Serv_Fotos)().Add(New Prod_Serv_Fotos With {.Ordem_Prod_Serv = Produto, .Posicao = Posicao, .Foto = _Fotos(Posicao)})
                Else
                    Gravada.Foto = _Fotos(Posicao)
                End If
            Next
            Salvar(Contexto, False)
        End Using
        Array.Clear(_Alteradas, 0, Quantidade_Fotos)
    End Sub

    Private Shared Function Criar_Imagem(Dados As Byte()) As ImageSource
        Dim Imagem As New BitmapImage
        Using Fluxo As New MemoryStream(Dados)
            Imagem.BeginInit()
            Imagem.CacheOption = BitmapCacheOption.OnLoad
            Imagem.StreamSource = Fluxo
            Imagem.EndInit()
        End Using
        Imagem.Freeze()
        Return Imagem
    End Function

End Class

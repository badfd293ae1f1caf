Imports System.Collections.ObjectModel
Imports System.Security.Cryptography.X509Certificates
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The digital certificates of a branch (table Filiais_Certificados, by thumbprint): Lista holds those of the branch
''' read, Certificados_Instalados the certificates with a private key installed for the user of this computer;
''' Insere_Certificado and Remove_Certificados change the branch's list, which is written with the branch.
''' </summary>
Public Class Classe_Certificados
    Inherits S9Classe_Dados(Of Filiais_Certificados)

    Private _Ordem_Filial As Integer = -1

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Inicia_Lista_Editavel()
    End Sub

    ''' <summary>The certificates installed that may sign (they hold their private key).</summary>
    Public ReadOnly Property Certificados_Instalados As New ObservableCollection(Of Filiais_Certificados)

    ''' <summary>Reads the certificates of the branch.</summary>
    Public Overloads Sub Pesquisar(Ordem_Filial As Integer)
        _Ordem_Filial = Ordem_Filial
        Contexto_Lista = Nothing
        Inicia_Lista_Editavel()
        For Each Certificado In Contexto_Lista.Set(Of Filiais_Certificados)().Where(Function(C) C.Ordem_Filial = Ordem_Filial).OrderBy(Function(C) C.Nome).ToList()
            Lista.Add(Certificado)
        Next
    End Sub

    ''' <summary>The branch whose certificates are listed (-1: none read).</summary>
    Public ReadOnly Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
    End Property

    ''' <summary>Lists the certificates of the user's personal store that hold their private key.</summary>
    Public Sub Buscar_Certificados_Instalados()
        Certificados_Instalados.Clear()
        Dim Repositorio As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        Repositorio.Open(OpenFlags.ReadOnly Or OpenFlags.OpenExistingOnly)
        Try
            For Each Certificado In Repositorio.Certificates.Cast(Of X509Certificate2)().Where(Function(C) C.HasPrivateKey).OrderBy(Function(C) C.Subject)
                Certificados_Instalados.Add(New Filiais_Certificados With {.Nome = Certificado.Subject, .Numero_Serie = Certificado.SerialNumber,
                                                                           .Impressao_Digital = Certificado.Thumbprint, .Validade = Certificado.NotAfter})
            Next
        Finally
            Repositorio.Close()
        End Try
    End Sub

    ''' <summary>Adds the certificate (one of Certificados_Instalados) to the branch's list, once.</summary>
    Public Sub Insere_Certificado(Certificado As Filiais_Certificados)
        If Certificado Is Nothing Then Exit Sub
        If Lista.Cast(Of Filiais_Certificados)().Any(Function(C) C.Impressao_Digital = Certificado.Impressao_Digital) Then Exit Sub
        Lista.Add(New Filiais_Certificados With {.Ordem_Filial = Math.Max(_Ordem_Filial, 0), .Nome = Certificado.Nome, .Numero_Serie = Certificado.Numero_Serie,
                                                 .Impressao_Digital = Certificado.Impressao_Digital, .Validade = Certificado.Validade})
    End Sub

    ''' <summary>Takes the certificates out of the branch's list.</summary>
    Public Sub Remove_Certificados(Certificados As IEnumerable(Of Filiais_Certificados))
        For Each Certificado In Certificados.ToList()
            Lista.Remove(Certificado)
        Next
    End Sub

    ''' <summary>Writes the list as the certificates of the branch (a new branch gets its Ordem here).</summary>
    Public Sub Gravar(Ordem_Filial As Integer)
        For Each Certificado As Filiais_Certificados In Lista
            Certificado.Ordem_Filial = Ordem_Filial
        Next
        Gravar_Lista()
        _Ordem_Filial = Ordem_Filial
    End Sub

End Class

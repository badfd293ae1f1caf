Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Text.RegularExpressions
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados

''' <summary>
''' The FCI maintenance (screen Tela_Manutencao_FCI): the FCI records (Prod_Serv_FCI) of the product read by
''' Controlador_Produtos are listed in Lista, those without a number too; their numbers are edited there and written by
''' Salvar_FCI, and Remover_FCI deletes records at once. Errors are left in Controlador_FCI.Mensagem_Erro.
''' </summary>
Public Class Classe_Prod_Serv_FCI_Manutencao
    Inherits BindableBase

    ''' <summary>The number of an FCI: 8-4-4-4-12 digits and capital letters A to F, joined by "-".</summary>
    Private Shared ReadOnly Formato_FCI As New Regex("^[A-F0-9]{8}-[A-F0-9]{4}-[A-F0-9]{4}-[A-F0-9]{4}-[A-F0-9]{12}$")

    Private WithEvents _Controlador_Produtos As New Classe_Prod_Serv_FCI_Manutencao_Produtos
    Private WithEvents _Controlador_FCI As New Classe_Prod_Serv_FCI

    Public ReadOnly Property Controlador_Produtos As Classe_Prod_Serv_FCI_Manutencao_Produtos
        Get
            Return _Controlador_Produtos
        End Get
    End Property

    Public ReadOnly Property Controlador_FCI As Classe_Prod_Serv_FCI
        Get
            Return _Controlador_FCI
        End Get
    End Property

    ''' <summary>The FCI records of the product, newest first.</summary>
    Public ReadOnly Property Lista As IList
        Get
            Return _Controlador_FCI.Lista
        End Get
    End Property

    ''' <summary>Each product read drops the unsaved edits and lists its FCI records; no product (or a new one) lists none.</summary>
    Private Sub _Controlador_Produtos_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _Controlador_Produtos.PropertyChanged
        If e.PropertyName <> "Linha" Then Exit Sub
        _Controlador_FCI.Cancela_Alteracoes()
        Dim Produto = _Controlador_Produtos.Linha
        If Produto Is Nothing OrElse Produto.Ordem = 0 Then
            _Controlador_FCI.Inicia_Lista_Nao_Editavel(Of Prod_Serv_FCI)()
        Else
            _Controlador_FCI.Ordem_Prod_Serv = Produto.Ordem
            _Controlador_FCI.Pesquisar(True, True, False).Wait()
        End If
    End Sub

    Private Sub _Controlador_FCI_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _Controlador_FCI.PropertyChanged
        If e.PropertyName = "Lista" Then Envia_Propriedade_Alterada("Lista")
    End Sub

    ''' <summary>Writes the numbers edited in Lista: every record must carry a number in the FCI format.</summary>
    Public Sub Salvar_FCI()
        _Controlador_FCI.Mensagem_Erro = Validar_FCI()
        If _Controlador_FCI.Mensagem_Erro <> "" Then Exit Sub
        Try
            _Controlador_FCI.Gravar_Lista_Sync()
        Catch ex As Exception
            _Controlador_FCI.Mensagem_Erro = ex.Message
        End Try
    End Sub

    Private Function Validar_FCI() As String
        If Lista IsNot Nothing Then
            For Each Registro In Lista.OfType(Of Prod_Serv_FCI)()
                If Not Formato_FCI.IsMatch(If(Registro.FCI, "")) Then
                    Return "A FCI """ & Registro.FCI & """ não tem o formato do número da FCI: XXXXXXXX-XXXX-XXXX-XXXX-XXXXXXXXXXXX, com números e letras de A a F maiúsculas."
                End If
            Next
        End If
        If _Controlador_Produtos.Linha Is Nothing OrElse _Controlador_Produtos.Linha.Ordem = 0 Then Return "Informe o produto."
        Return ""
    End Function

    ''' <summary>Deletes the FCI records from the database and from Lista; the other edits stay to be saved.</summary>
    Public Sub Remover_FCI(FCIs As List(Of Prod_Serv_FCI))
        Using Contexto = S9DbContext.Conectar(_Controlador_FCI.Conexao, _Controlador_FCI.Caminho_ArqID)
            For Each Registro In FCIs
                Dim Gravado = Contexto.Set(Of Prod_Serv_FCI)().Find(Registro.Ordem)
                If Gravado IsNot Nothing Then Contexto.Set(Of Prod_Serv_FCI)().Remove(Gravado)
            Next
            Contexto.SaveChanges()
        End Using
        For Each Registro In FCIs
            _Controlador_FCI.Contexto_Lista.Entry(Registro).State = EntityState.Detached
            Lista.Remove(Registro)
        Next
    End Sub

    ''' <summary>Drops the product and its FCI records, with their unsaved edits.</summary>
    Public Sub Limpar_Campos()
        _Controlador_Produtos.Linha = Nothing
    End Sub

End Class

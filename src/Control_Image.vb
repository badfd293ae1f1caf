Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The photo of a row shown in a list (the messages screen's contacts): it shows its Imagem; a double click chooses
''' another picture file and makes it the photo of the row (its Foto_Imagem), written to the table Contexto names
''' (e.g. Funcionarios) under the row's Ordem. Proprietario is the controller whose rows the list shows.
''' </summary>
Public Class Control_Image
    Inherits ContentControl

    Public Shared ReadOnly ImagemProperty As DependencyProperty = DependencyProperty.Register("Imagem", GetType(UIElement), GetType(Control_Image), New PropertyMetadata(Nothing, AddressOf Imagem_Mudou))
    Public Shared ReadOnly ContextoProperty As DependencyProperty = DependencyProperty.Register("Contexto", GetType(String), GetType(Control_Image), New PropertyMetadata(""))
    Public Shared ReadOnly ProprietarioProperty As DependencyProperty = DependencyProperty.Register("Proprietario", GetType(Object), GetType(Control_Image), New PropertyMetadata(Nothing))

    Public Property Imagem As UIElement
        Get
            Return CType(GetValue(ImagemProperty), UIElement)
        End Get
        Set(value As UIElement)
            SetValue(ImagemProperty, value)
        End Set
    End Property

    Public Property Contexto As String
        Get
            Return CStr(GetValue(ContextoProperty))
        End Get
        Set(value As String)
            SetValue(ContextoProperty, value)
        End Set
    End Property

    Public Property Proprietario As Object
        Get
            Return GetValue(ProprietarioProperty)
        End Get
        Set(value As Object)
            SetValue(ProprietarioProperty, value)
        End Set
    End Property

    Private Shared Sub Imagem_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, Control_Image).Content = e.NewValue
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(e As MouseButtonEventArgs)
        MyBase.OnMouseDoubleClick(e)
        Dim Linha = DataContext
        If Linha Is Nothing OrElse String.IsNullOrEmpty(Contexto) Then Exit Sub
        Dim Foto = Linha.GetType().GetProperty("Foto_Imagem")
        Dim Chave = Linha.GetType().GetProperty("Ordem")
        Dim Tipo = GetType(S9DbContext).Assembly.GetType("S9_Classe_Dados." & Contexto)
        If Foto Is Nothing OrElse Chave Is Nothing OrElse Tipo Is Nothing Then Exit Sub

        Dim Escolha As New Microsoft.Win32.OpenFileDialog With {.Filter = "Imagens|*.jpg;*.jpeg;*.png;*.bmp;*.gif"}
        If Escolha.ShowDialog() <> True Then Exit Sub

        Using Banco = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Registro = Banco.Set(Tipo).Find(Chave.GetValue(Linha))
            If Registro Is Nothing Then Exit Sub
            Tipo.GetProperty("Foto_Imagem").SetValue(Registro, Escolha.FileName)
            Banco.SaveChanges()
        End Using
        Foto.SetValue(Linha, Escolha.FileName)
        e.Handled = True
    End Sub

End Class

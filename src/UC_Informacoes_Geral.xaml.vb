' Hosts the general section of the Tela_Informacoes screen. It opens the document registration
' screen already filtered to the current client or supplier. Focus returns to the documents button
' when that screen closes.
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls.Primitives

Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios_Dados

Partial Public Class UC_Informacoes_Geral

    Public ReadOnly Property Tela_Pai As Tela_Informacoes
        Get
            Static Tabela_pai As Tela_Informacoes = Nothing
            If Tabela_pai Is Nothing Then Tabela_pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Informacoes)(Me, Nothing)
            Return Tabela_pai
        End Get
    End Property

    Private Sub B_Documentos_Click(sender As Object, e As RoutedEventArgs) Handles B_Documentos.Click
        ' A new controller is created for each click. Its filter carries the current row's Ordem,
        ' and the window is located from Tela_Pai.
        Dim tela_doc As New DocumentRegistrationScreen
        AddHandler tela_doc.Fechou_Tela, AddressOf Fechou_Tela_Doc
        tela_doc.Controlador = New Classe_Documentos
        tela_doc.Controlador.Controlador_Filtro.Ordem_Cli_For = Tela_Pai.Controlador.Linha.Ordem
        tela_doc.Exibir_Sem_Tela_Busca(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Arvore_Visual.Localiza_Visual_Parent(Of Window)(Tela_Pai, Nothing), True, Nothing)
    End Sub

    ''' <summary>
    ''' Subscribed in B_Documentos_Click, so focus comes back to the button that opened the
    ''' documents screen.
    ''' </summary>
    Private Sub Fechou_Tela_Doc()
        B_Documentos.Focus()
    End Sub
End Class

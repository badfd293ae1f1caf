' Code-behind for the control that starts the ABC classification. Its button runs the parent
' screen's controller on a worker thread, then shows the classified count or the error in a
' dialog. Validation errors carry a field name, which Campo_Do_Erro turns into the control passed
' as the dialog's focus target.
Imports System.Windows
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Excecao
Imports System.ComponentModel

Public Class UC_Classificacao_Produtos_ABC_Gravar

    '*********************************************************************************************
    '* PROPRIEDADES
    '*********************************************************************************************

    Private _Tela_Pai As ClassificacaoAbcScreen
    Public ReadOnly Property Tela_Pai As ClassificacaoAbcScreen
        Get
            ' The first lookup up the visual tree is cached; a Nothing result isn't, so the lookup
            ' repeats on the next access.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of ClassificacaoAbcScreen)(Me)
            End If
            Return _Tela_Pai
        End Get
    End Property

    '*********************************************************************************************
    '* CONSTRUTORES
    '*********************************************************************************************

    Public Sub New()

        ' Esta chamada é exigida pelo Windows Form Designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

    Private Sub B_Gerar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gerar.Click
        Gerar()
    End Sub

    Private Async Sub Gerar()

        ' The products are classified away from the screen's thread; the button waits for it.
        Dim Controlador = Tela_Pai.Controlador
        B_Gerar.IsEnabled = False
        Try
            Await Task.Run(Sub() Controlador.Gerar())
            ' After Await, execution resumes on the UI thread for the dialog; exceptions from
            ' Controlador.Gerar come out of the Await into the Catch blocks.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Classificação concluída: " & Controlador.Qtde_Classificados & " produtos classificados.", Foco_Acessibilidade:=B_Gerar)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Foco_Acessibilidade:=Campo_Do_Erro(ex.Nome_Campo))
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Foco_Acessibilidade:=Campo_Do_Erro(ex.Nome_Campo))
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erro", ex.Message, Foco_Acessibilidade:=B_Gerar)
        Finally
            ' Runs on every path, so errors never leave the button disabled.
            B_Gerar.IsEnabled = True
        End Try

    End Sub

    ''' <summary>The field of the value refused (the button when it is none of them).</summary>
    Private Function Campo_Do_Erro(Nome_Campo As String) As System.Windows.Controls.Control
        ' For example, "Perc_B" focuses Perc_B; any unlisted name falls back to B_Gerar.
        Select Case Nome_Campo
            Case "Data Inicial" : Return Data_Inicial
            Case "Data Final" : Return Data_Final
            Case "Perc_A" : Return Perc_A
            Case "Perc_B" : Return Perc_B
            Case Else : Return B_Gerar
        End Select
    End Function

End Class

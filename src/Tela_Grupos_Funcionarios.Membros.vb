Imports System.Windows
Imports S9_Classes
Imports S9_Funcoes

' The employee groups register's members that its code-behind (Tela_Grupos_Funcionarios.xaml.vb) calls and its
' buttons: the area's controllers (Controlador, from the screen it is placed in), the tooltips, the fields each user
' may edit, and the new, edit, members, save and delete of the groups (table Grupos_Funcionarios).
Partial Public Class Tela_Grupos_Funcionarios

    ''' <summary>The employee area's controllers, held by the screen the register is placed in.</summary>
    Private ReadOnly Property Controlador As Classe_Pessoas_Funcionarios
        Get
            Return _Tela_Pai.Controlador
        End Get
    End Property

    Private ReadOnly Property Grupos As Classe_Grupos_Funcionarios
        Get
            Return Controlador.Controlador_Grupos_Funcionarios
        End Get
    End Property

    Private Sub Atribui_Tooltips()
        B_Novo.ToolTip = "Novo grupo de funcionários"
        B_Editar.ToolTip = "Editar o grupo escolhido na lista"
        B_Salvar.ToolTip = "Gravar o grupo"
        B_Deletar.ToolTip = "Apagar o grupo"
    End Sub

    ''' <summary>The group's fields are editable for a user who may include or change groups.</summary>
    Private Sub Permissoes()
        Dim Permissao = Controlador.Permissoes_Usuario_Selecionado.GrupoFuncionario
        Codigo.IsEnabled = Permissao.Incluir OrElse Permissao.Alterar
        Nome.IsEnabled = Codigo.IsEnabled
    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click
        Grupos.Nova_Linha()
        Codigo.Focus()
    End Sub

    Private Sub B_Editar_Click() Handles B_Editar.Click
        Dim Escolhido = TryCast(Lista_Grupos.SelectedItem, S9_Classe_Dados.Grupos_Funcionarios)
        If Escolhido Is Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Escolha na lista o grupo a editar.", Foco_Acessibilidade:=Lista_Grupos)
            Exit Sub
        End If
        Grupos.Acha1(CLng(Escolhido.Ordem))
        Nome.Focus()
    End Sub

    Private Sub Lista_Grupos_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles Lista_Grupos.MouseDoubleClick
        If B_Editar.IsEnabled Then B_Editar_Click()
    End Sub

    Private WithEvents _Membros As UC_Adicionar_Funcionarios

    ''' <summary>Opens the employees picker with the group's members; those chosen are its members, written with the group.</summary>
    Private Sub B_Membros_Click() Handles B_Membros.Click
        If Grupos.Linha Is Nothing Then Exit Sub
        _Membros = New UC_Adicionar_Funcionarios(Tela_Raiz, Tela_Em_Si, New ObjectModel.ObservableCollection(Of S9_Classe_Dados.FuncionariosBase)(Grupos.Membros()))
    End Sub

    Private Sub _Membros_Antes_Fechar(ByRef e As Adicionar_Funcionarios_EventArgs) Handles _Membros.Antes_Fechar
        Grupos.Linha.Lista_Funcionarios = String.Join(";", e.Lista_Funcionarios.Select(Function(F) F.Ordem))
    End Sub

    ''' <summary>Writes the group (a new one for a user who may include, a written one for who may change) and lists the groups again.</summary>
    Private Sub B_Salvar_Click() Handles B_Salvar.Click
        Dim Permissao = Controlador.Permissoes_Usuario_Selecionado.GrupoFuncionario
        If Not If(Grupos.Linha.Ordem = 0, Permissao.Incluir, Permissao.Alterar) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário não tem permissão para gravar grupos de funcionários.", Foco_Acessibilidade:=B_Salvar)
            Exit Sub
        End If
        Try
            Grupos.Gravar_Linha()
            Grupos.Pesquisar_Todos()
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Grupo gravado.", Foco_Acessibilidade:=B_Novo)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            Nome.Mensagem_Erro = ex.Message
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Acessibilidade:=Nome)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Acessibilidade:=B_Salvar)
        End Try
    End Sub

    ''' <summary>After the user confirms, deletes the group written and starts a new one.</summary>
    Private Sub B_Deletar_Click() Handles B_Deletar.Click
        If Grupos.Linha Is Nothing OrElse Grupos.Linha.Ordem = 0 Then Exit Sub
        Dim Dlg As New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", "Deseja apagar esse grupo?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"})
        AddHandler Dlg.Dialogo_Concluido, Sub(D As Dialogo, Args As Dialogo_Concluido_EventArgs)
                                              If D.Botao_Selecionado <> "Sim" Then Exit Sub
                                              Try
                                                  Grupos.Apagar_Linha()
                                                  Grupos.Pesquisar_Todos()
                                                  Grupos.Nova_Linha()
                                              Catch ex As Exception
                                                  Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Acessibilidade:=B_Deletar)
                                              End Try
                                          End Sub
    End Sub

End Class

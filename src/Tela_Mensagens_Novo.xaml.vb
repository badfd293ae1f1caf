Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.S9DbContext
Imports S9_Classes
Imports S9_Classes.Uteis
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Mensagens
Imports System.Collections.ObjectModel
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class Tela_Mensagens_Novo
    Inherits JaltaRioTela_Acoplavel

    '/// Controladores
    Private _Controlador_Mensagens As Classe_Mensagens
    Private _Controlador_Recentes As Classe_Ultimos_Acessos
    Private _Controlador_Funcionarios As Classe_Funcionarios
    Private _Tipo As Classe_Mensagens.Tipo_Nova_Mensagem

    'Controlador para buscar as fotos dos funcionarios(remetentes)
    Private _Controlador_Funcionarios_Fotos As New Classe_Funcionarios_Fotos

    '/// Outros
    Private _Tela_Espera As New Espera_Cinza
    Private _Tela_Espera_Fotos As New Espera_Circular

    Private WithEvents _Busca_Para_Funcionarios As UC_Adicionar_Funcionarios
    Private WithEvents _Busca_Para_Grupo_Funcionarios As AdicionarGruposFuncionariosControl

#Region " Construtor "
    Sub New(ByRef Controlador_Mensagens As Classe_Mensagens, ByRef Controlador_Recentes As Classe_Ultimos_Acessos, Tipo As Classe_Mensagens.Tipo_Nova_Mensagem, Linha_Selecionada As Mensagens_Foto_RTF, Optional Funcionario As Mensagens_Funcionarios = Nothing)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        _Controlador_Mensagens = Controlador_Mensagens
        _Controlador_Recentes = Controlador_Recentes
        _Tipo = Tipo

        'limpa o controlador
        _Controlador_Mensagens.Nova_Linha()

        ListBox_Recentes.DataContext = _Controlador_Recentes

        'Coloca o controlador de funcionarios fotos aqui para não esperar buscar fotos e so depois carrega a tela
        ComboBox_Foto.DataContext = _Controlador_Funcionarios_Fotos

        ' Set after Nova_Linha so the bindings point to the freshly cleared row and not to a
        ' previous message.
        Me.DataContext = _Controlador_Mensagens.Linha

        'Funcionario remetente desabilitado somente para shop
        ComboBox_Foto.IsEnabled = If(Sistema.Instancia.Versao_ACP_Rodando = Versao_Shop.Versao_2, False, True)

        '*** EFETUADO AQUI PARA NÃO ESPERAR A ORDENAÇÃO DAS COLUNAS E NEM FILTROS
        If Tipo = Classe_Mensagens.Tipo_Nova_Mensagem.Nova_Mensagem Then
            'Não colocar o foco direto no RTB porque no shopping a tecla F2 está como atalho no sistema(Aumentar Letras) automaticamente.
            TextBox_Assunto.Focus()
        Else
            'Foco na própria mensagem automaticamente
            RTB.Focus()
        End If

        'Efetuado desta forma para fazer após a tela carregada para não atrapalhar peformance de tela
        Pesquisar_Foto_Funcionario()

        'Registra o duplo clique do mouse no listbox
        ListBox_Recentes.AddHandler(Control.PreviewMouseDoubleClickEvent, New RoutedEventHandler(AddressOf ListBox_Recentes_MouseClick))

    End Sub

    Async Sub Pesquisar_Foto_Funcionario()

        'Pesquisa as fotos para aparecer no combobox
        'faz em outra thread para exibir a tela mais rapido sem ficar dando esperar as fotos pesquisar
        Await Task.Run(
             Sub()

                 ' Runs on a worker thread, so the combo box is only touched inside
                 ' Dispatcher.BeginInvoke below.
                 _Controlador_Funcionarios_Fotos.Pesquisar(Usuario_Atual.Instancia.Ordem, False)

                 'Com o funcionário no combo box, seleciona-o automatico somente se tiver pelo menos um item
                 ComboBox_Foto.Dispatcher.BeginInvoke(
                                        Sub()
                                            'Funcionario remetente desabilitado somente para shop 2
                                            ComboBox_Foto.IsEnabled = If(Sistema.Instancia.Versao_ACP_Rodando = Versao_Shop.Versao_2, False, True)

                                            'Somente deixa selecionar o item se tiver itens, para não dar erro
                                            If ComboBox_Foto.Items.Count > 0 Then
                                                ' Selects the first photo only when the search
                                                ' returned something; an empty list leaves no
                                                ' selection.
                                                ComboBox_Foto.SelectedIndex = 0
                                            End If
                                        End Sub)

             End Sub)

    End Sub

#End Region

#Region " Eventos Tela "

#Region " Botões "

    Private Sub _Busca_Para_Fechou_Tela(ByRef e As Adicionar_Funcionarios_EventArgs) Handles _Busca_Para_Funcionarios.Antes_Fechar
        Adicionar_Destinatarios(e.Lista_Funcionarios)
    End Sub

    ''' <summary>Opens the employees picker with the recipients already chosen.</summary>
    Private Sub Button_Busca_Funcionario_Click() Handles Button_Busca_Funcionario.Click
        _Busca_Para_Funcionarios = New UC_Adicionar_Funcionarios(Tela_Raiz, Tela_Em_Si, New ObservableCollection(Of FuncionariosBase)(Destinatarios_Escolhidos()))
    End Sub

    Public Sub Button_Enviar_Click() Handles Button_Enviar.Click

        Enviar()

    End Sub

#End Region

    ''' <summary>A double click on a recent contact makes him a recipient (the screen's button clicks also reach here).</summary>
    Private Sub ListBox_Recentes_MouseClick(sender As Object, e As RoutedEventArgs)
        If e.RoutedEvent IsNot Control.PreviewMouseDoubleClickEvent Then Exit Sub
        Dim Recente = TryCast(ListBox_Recentes.SelectedItem, Ultimos_Acessos_Funcionarios)
        If Recente Is Nothing Then Exit Sub
        Adicionar_Destinatarios({New FuncionariosBase With {.Ordem = Recente.Codigo_Inteiro, .Apelido = Recente.Apelido}})
    End Sub

    Private Sub Tela_Mensagens_Novo_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Every key is marked handled first and reset in Case Else, so only F2 and Escape stop
        ' routing and all other keys keep their normal behaviour.
        e.Handled = True

        Select Case e.Key

            Case Key.F2
                ' Focus moves to the button first, as a mouse click would, so the field being
                ' edited loses focus before Enviar runs.
                Me.Button_Enviar.Focus()
                Me.Button_Enviar_Click()

            Case Key.Escape
                ' Same order as F2: focus leaves the current field before the screen closes.
                Me.Botoes_Controle_Tela.Focus()
                Me.Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub Tela_Mensagens_Novo_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        If _Tipo = Classe_Mensagens.Tipo_Nova_Mensagem.Nova_Mensagem Then
            TextBox_Assunto.Focus()
        Else
            RTB.Focus()
        End If

    End Sub

#End Region

#Region " Eventos Controlador "

    Private Sub _Adicionar_Grupo_Funcionarios_Fechou_Tela(ByRef e As Adicionar_Funcionarios_EventArgs) Handles _Busca_Para_Grupo_Funcionarios.Antes_Fechar
        Adicionar_Destinatarios(e.Lista_Funcionarios)
    End Sub

#End Region

    ''' <summary>Opens the employee groups picker; its confirm button (Gravavel) hands back the employees of the groups chosen.</summary>
    Private Sub Button_Busca_Grupo_Click() Handles Button_Busca_Grupo.Click
        _Busca_Para_Grupo_Funcionarios = New AdicionarGruposFuncionariosControl(Tela_Raiz, Tela_Em_Si, New JaltaRio_Funcoes.JaltaRio.Async.AsyncObservableCollection(Of FuncionariosBase)(Destinatarios_Escolhidos()), True)
    End Sub

    Private Sub Button_Remover_Func_Click(sender As Object, e As RoutedEventArgs) Handles Button_Remover_Func.Click
        If ListBox_Para.SelectedItem Is Nothing Then Exit Sub
        _Controlador_Mensagens.Linha.NView_Mensagens_Funcionarios.Remove(CType(ListBox_Para.SelectedItem, View_Mensagens_Funcionarios))
    End Sub

    Private Sub Button_Remover_Todos_Click(sender As Object, e As RoutedEventArgs) Handles Button_Remover_Todos.Click
        _Controlador_Mensagens.Linha.NView_Mensagens_Funcionarios.Clear()
    End Sub

    ''' <summary>The recipients of the message, as the pickers list them.</summary>
    Private Function Destinatarios_Escolhidos() As IEnumerable(Of FuncionariosBase)
        Return _Controlador_Mensagens.Linha.NView_Mensagens_Funcionarios.Where(Function(F) F.Ordem_Funcionario <> 0).
            Select(Function(F) New FuncionariosBase With {.Ordem = F.Ordem_Funcionario, .Apelido = F.Apelido_Funcionario}).ToList()
    End Function

    ''' <summary>The employees chosen become recipients (those already recipients are skipped).</summary>
    Private Sub Adicionar_Destinatarios(Funcionarios As IEnumerable(Of FuncionariosBase))
        If Funcionarios Is Nothing Then Exit Sub
        Dim Destinatarios = _Controlador_Mensagens.Linha.NView_Mensagens_Funcionarios
        For Each Func In Funcionarios.ToList()
            If Not Destinatarios.Any(Function(D) D.Ordem_Funcionario = Func.Ordem) Then
                Destinatarios.Add(New View_Mensagens_Funcionarios With {.Ordem_Funcionario = Func.Ordem, .Apelido = Func.Apelido, .Apelido_Funcionario = Func.Apelido})
            End If
        Next
    End Sub

#Region " Metodos "

    ''' <summary>
    ''' Saves the current row and closes the screen only on success; any failure shows a dialog and
    ''' keeps the screen open with its data.
    ''' </summary>
    Sub Enviar()

        ' Default control for the error dialog, used for unknown field names and for errors that
        ' are not about a required field.
        Dim Controle As Control = Button_Enviar

        Try
            '=============== GRAVA O REGISTRO =============================

            '40% da mensagem inicia aqui
            _Controlador_Mensagens.Gravar_Linha()

        Catch ex As Campo_Obrigatorio_Branco

            ' Maps the required field reported by Gravar_Linha to the control that should receive
            ' focus after the dialog.
            Select Case ex.Nome_Campo
                Case "Para" : Controle = ListBox_Para
                Case "Assunto"
                    Controle = TextBox_Assunto
                    ' Only the subject also shows the message inline on the field itself.
                    TextBox_Assunto.Mensagem_Erro = ex.Message
                Case "Mensagem" : Controle = RTB
            End Select

            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Erro",
                           ex.Message,
                           Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Minimo, Nothing, Controle,
                           Nothing, "", TextAlignment.Center, False, True, False)

            ' Leaves without closing so the user can fill the missing field and send again.
            Exit Sub

        Catch ex As Exception

            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Erro",
                           ex.Message,
                           Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Minimo, Nothing, Controle,
                           Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End Try

        ' Reached only after Gravar_Linha finished without an exception.
        Me.Fechar(False)

    End Sub

#End Region

End Class

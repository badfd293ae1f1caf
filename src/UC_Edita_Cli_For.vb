' Generic WPF editing screen for one Cli_For record, bound to a controller of type Tipo that holds
' the record, its contacts, photo and city data. The constructor picks or loads the controller,
' lets the subclass initialise, sets the DataContext and only then starts the dirty checker. The
' checker's DirtyChanged event enables the save button. Field handlers warn about duplicate name,
' CPF or CNPJ, open CEP, city and country searches, and re-check the IBGE code when city or state
' lose focus. Saving goes through the subclass's Gravar_Linha; validation exceptions are mapped
' back to the offending control, and a successful save restarts the dirty checker.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Excecao
Imports JaltaRioControls
Imports JaltaRio_Funcoes

''' <summary>
''' Tipo must be a Classe_Cli_For with a parameterless constructor so the Controlador getter can
''' create one on demand; Tipo_Linha is used here only as the second type argument of the country
''' lookup returned by the subclass.
''' </summary>
Public MustInherit Class UC_Edita_Cli_For(Of Tipo As {S9_Classes.Classe_Cli_For, New},
                                                     Tipo_Linha As {Class, New, System.ComponentModel.INotifyPropertyChanged})
    Inherits UC_Edita_Cli_For
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Raised for Controlador and the two IBGE flags so that bindings on this control refresh.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Watches the controls under Grid_Principal once started; its DirtyChanged event decides
    ''' whether B_Gravar is enabled, and it is started again after each successful save.
    ''' </summary>
    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker
    ''' <summary>
    ''' Held WithEvents so that Fechou_Tela from the most recently opened CEP search can return
    ''' focus to the CEP field.
    ''' </summary>
    Protected WithEvents _UC_Cep As UC_CEP

    ''' <summary>
    ''' Lazily creates an empty Tipo on first read, so reading before any assignment yields a blank
    ''' controller rather than Nothing; both the lazy creation and the setter raise PropertyChanged.
    ''' </summary>
    Protected Property Controlador As Tipo
        Get
            If _Controlador Is Nothing Then
                _Controlador = New Tipo
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Controlador"))
            End If

            Return _Controlador
        End Get
        Set(value As Tipo)
            _Controlador = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Controlador"))
        End Set
    End Property

    Private _Controlador As Tipo
    ''' <summary>
    ''' Captured from Borda_Externa after it is styled in the constructor, and reused for the
    ''' contact screen so its border matches this one.
    ''' </summary>
    Private _Estilo_Borda_Externa_Modulo As Style = Nothing
    Protected _Borda_Fundo As Ambiente.Estilo_Borda_Fundo_Modulos = Ambiente.Estilo_Borda_Fundo_Modulos.Tela_Inteira
    Protected _Tela_Raiz_Pai As Grid
    Protected _Tela_Em_Si_Pai As Grid

    ''' <summary>
    ''' Controller choice: a supplied controller wins; otherwise a nonzero Ordem_Cli_For is loaded
    ''' into a lazily created controller; with neither, the record stays blank. Example:
    ''' Controlador_Cli_For Nothing and Ordem_Cli_For 15 means the getter creates a new Tipo,
    ''' Acha1(15, …) runs, and contacts load only if Acha1 returned True.
    ''' </summary>
    Public Sub New(ByVal Tela_Raiz_Pai As Grid,
                   ByVal Tela_Em_Si_Pai As Grid,
                   Optional Ordem_Cli_For As Integer = 0,
                   Optional ByVal Controlador_Cli_For As Tipo = Nothing,
                   Optional ByVal Borda_Fundo_Modulo As Ambiente.Estilo_Borda_Fundo_Modulos = Ambiente.Estilo_Borda_Fundo_Modulos.Tela_Inteira)

        _Tela_Raiz_Pai = Tela_Raiz_Pai
        _Tela_Em_Si_Pai = Tela_Em_Si_Pai

        If Controlador_Cli_For IsNot Nothing Then
            Controlador = Controlador_Cli_For
        Else
            If Not Ordem_Cli_For = 0 Then
                If Controlador.Acha1(Ordem_Cli_For, True, False) Then
                    Controlador.Acha_Contatos(True)
                End If
            End If
        End If

        ' The subclass initialises with the final controller before anything below reads
        ' Controlador.Linha or its sub-controllers.
        Carrega_Informacoes_Inicializacao(Controlador)

        Border_Extensao.Estilo_Borda_Externa(Borda_Externa, Borda_Fundo_Modulo)
        _Borda_Fundo = Borda_Fundo_Modulo
        _Estilo_Borda_Externa_Modulo = Borda_Externa.Style

        ' The photo is looked up by the record's Ordem; when nothing is found, the default picture
        ' is made visible instead.
        Dim Foto = Controlador.Controlador_Fotos.Acha_Foto_CliFor(Controlador.Linha.Ordem)

        ' Both IBGE indicators bind to the city sub-controller, and Verificar_Codigo_IBGE sets
        ' their initial state for the loaded city.
        IBGE_Atencao.DataContext = Controlador.Controlador_Cidade_Cadastrais
        IBGE_OK.DataContext = Controlador.Controlador_Cidade_Cadastrais
        Verificar_Codigo_IBGE()

        If Foto IsNot Nothing Then
            Foto_Cabecalho.Imagem = Foto
        Else
            Foto_Padrao.Visibility = Windows.Visibility.Visible
        End If

        ' Of these sub-controllers, only contacts is switched on for this screen.
        Controlador.Utiliza_Controlador_Contatos = True
        Controlador.Utiliza_Controlador_Credito = False
        Controlador.Utiliza_Controlador_Efetuados = False
        Controlador.Utiliza_Controlador_Mala = False
        Controlador.Utiliza_Controlador_Documentos_Autorizados = False

        ' GotFocus is a routed event, so attaching it to the list catches focus entering any
        ' control inside a contact row.
        Lista_Contatos.AddHandler(UIElement.GotFocusEvent, New RoutedEventHandler(AddressOf TextBox_Contato_GotFocus))


        ' Assigned after the flags above so that bindings see the fully configured controller.
        Me.DataContext = Controlador

        ' Started last, so the controls it watches already show the loaded record when tracking
        ' begins.
        _DChecker.Container = Grid_Principal
        _DChecker.Start()
    End Sub


    Private Sub Template_Simples_Checked(sender As Object, e As RoutedEventArgs) Handles Template_Simples.Checked
        Troca_Template("Contatos_Clientes_Simples")
    End Sub

    Private Sub Template_Completo_Checked(sender As Object, e As RoutedEventArgs) Handles Template_Completo.Checked
        Troca_Template("Contatos_Clientes_Completo")
    End Sub

    Private Sub B_Alterar_Foto_Click(sender As Object, e As RoutedEventArgs) Handles B_Alterar_Foto.Click

        Dim Arquivo As String = "", Foto As String

        _DChecker.Forcar_Carregar(True)
        ' Changing the photo requires the corporate feature; otherwise the standard message is
        ' shown, focus returns to B_Voltar, and nothing else happens.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                                     Ambiente.Sistema.Mensagem_Padrao_Para_Corporate,
                               Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                               B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Three outcomes follow. A non-empty Arquivo is shown as a message and nothing is saved.
        ' An empty Foto ends the method silently. Any other result goes on to saving.
        Foto = Funcoes.Arquivos_Fotos.Le_Foto_JPG(300, Arquivo, 260, 360)

        If Not Arquivo = "" Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Foto", Arquivo, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno,
                           Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        ElseIf Foto = "" Then
            Exit Sub
        Else
            ' A nonzero Ordem on the photo sub-controller means a photo record already exists, so
            ' the replacement is confirmed first with "Não" as the default; saving then happens
            ' inside the dialog callback, not in this method.
            If Not Controlador.Controlador_Fotos.Linha.Ordem = 0 Then
                Dim Dlg As Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Trocar Foto", "Deseja realmente trocar a foto atual?",
                               {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                               False, "Não",
                               Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, False, "", True, False)
                AddHandler Dlg.Dialogo_Concluido,
                               Sub(Dialogo As Dialogo, e1 As Dialogo_Concluido_EventArgs)
                                   If Dialogo.Botao_Selecionado = "Sim" Then
                                       Grava_Foto(Foto)
                                   End If
                                   B_Voltar.Focus()
                               End Sub
            Else
                Grava_Foto(Foto)
            End If

        End If
    End Sub

    Private Sub B_Adicionar_Contato_Click() Handles B_Adicionar_Contato.Click
        Adiciona_Edita_Contato()
    End Sub

    ''' <summary>
    ''' Only the single SelectedValue is edited, even when several rows are selected.
    ''' </summary>
    Private Sub B_Editar_Contato_Click() Handles B_Editar_Contato.Click

        If Lista_Contatos.SelectedItem Is Nothing Then
            Dialogo.Exibir(_Tela_Raiz_Pai, Tela_Em_Si, "Editar",
                           "Selecione um contato para editar.",
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                           B_Editar_Contato, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub

        Else
            Adiciona_Edita_Contato(CType(Lista_Contatos.SelectedValue, Cli_For_Contatos))
        End If

    End Sub

    Private Sub Lista_Contatos_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Lista_Contatos.MouseDoubleClick
        ' Only a double-click that the helper accepts as being on a list item opens the editor.
        If Funcoes.Verifica_Se_Clicou_ListBoxItem(e) Then
            B_Editar_Contato_Click()
        End If
    End Sub


    Private Sub Template_Simples_Click() Handles Template_Simples.Click
        Troca_Template("Contatos_Clientes_Simples")
    End Sub

    Private Sub Template_Completo_Click() Handles Template_Completo.Click
        Troca_Template("Contatos_Clientes_Completo")
    End Sub

    ''' <summary>
    ''' Removes every selected contact, after confirmation.
    ''' </summary>
    Private Sub B_Apagar_Contato_Click() Handles B_Apagar_Contato.Click
        Dim Lista_Objetos As List(Of Cli_For_Contatos)
        Dim Dlg As Dialogo

        If Lista_Contatos.SelectedItem Is Nothing Then
            Dialogo.Exibir(_Tela_Raiz_Pai, Tela_Em_Si, "Remover",
                           "Selecione ao menos um contato para remover.",
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                           B_Apagar_Contato, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' The selection is copied now because removal runs later, in the dialog callback; the same
        ' copy is also handed to the dialog.
        Lista_Objetos = New List(Of Cli_For_Contatos)
        Lista_Objetos.AddRange(Lista_Contatos.SelectedItems.Cast(Of Cli_For_Contatos).ToList)

        Dlg = New Dialogo(_Tela_Raiz_Pai, Tela_Em_Si, "Remover",
                       "Deseja realmente remover o(s) contato(s) selecionado(s) ?",
                       {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                       False, "Não",
                       Tamanhos_Dialogo_Modal.Pequeno, Lista_Objetos, B_Apagar_Contato,
                       False, "", True, False)
        AddHandler Dlg.Dialogo_Concluido,
                       Sub(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs)
                           ' Only "Não" cancels; the loop removes each contact in the copied list
                           ' from the contact sub-controller's Lista.
                           If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

                           For I As Integer = 0 To Lista_Objetos.Count - 1
                               Controlador.Controlador_Contatos.Lista.Remove(Lista_Objetos(I))
                           Next

                           ' When no contacts remain, focus returns to the add button, since edit
                           ' and remove would have nothing to act on.
                           If Controlador.Controlador_Contatos.Lista.Count = 0 Then
                               Dialogo.Retorno_Foco = B_Adicionar_Contato
                           End If
                       End Sub

    End Sub

    Private Sub Codigo_Pais_Clicou_Lupa() Handles Codigo_Pais.Clicou_Lupa
        ' The country search is built by the subclass and opened with the current text of
        ' Codigo_Pais.
        Dim Tela = Retorna_Detalhe_Paises()
        Tela.Selecionar(Tela_Raiz, Tela_Em_Si, "Países - Busca", Me.Telefone_Principal, Nothing, Codigo_Pais.Text, Nothing, Nothing,
                        Nothing, "", Nothing, Nothing,
                        New Thickness(200, 70, 200, 70),
                        Codigo_Pais, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Tela_Inteira, Nothing, 0, True, True, True, "")
    End Sub

    ''' <summary>
    ''' The duplicate-name warning applies only to new records (Ordem 0). A Long compared with
    ''' Nothing is compared with 0, so a result of 0 means no clash and clears the warning; a result
    ''' of 57 shows "…pelo código 57." This only warns and does not block saving.
    ''' </summary>
    Private Sub Nome_LostFocus() Handles Nome.LostFocus
        Dim Cod_Pre_existente As Long

        If Controlador.Linha.Ordem <> 0 Then Exit Sub

        Cod_Pre_existente = Controlador.Busca_Nome_Repetido(Nome.Text)
        If Cod_Pre_existente = Nothing Then
            Nome.Mensagem_Atencao = ""
            Exit Sub
        Else
            Nome.Mensagem_Atencao = "O nome digitado já está em uso pelo código " & Cod_Pre_existente & "."
        End If
    End Sub

    ''' <summary>
    ''' Same rule as for Nome, applied to CPF.
    ''' </summary>
    Private Sub CPF_LostFocus() Handles CPF.LostFocus
        Dim Cod_Pre_existente As Long

        If Controlador.Linha.Ordem <> 0 Then Exit Sub

        Cod_Pre_existente = Controlador.Busca_CPF_Repetido(Me.CPF.Text)
        If Cod_Pre_existente = Nothing Then
            CPF.Mensagem_Atencao = ""
            Exit Sub
        Else
            CPF.Mensagem_Atencao = "O CPF digitado já está em uso pelo código " & Cod_Pre_existente & "."
        End If
    End Sub

    ''' <summary>
    ''' Cleans the typed CNPJ and, if anything remains, queries Cli_For rows whose CNPJ equals it or
    ''' the current record's CNPJ, excluding the current Codigo and codes not above 0; the first
    ''' match's code goes into the warning. Unlike Nome and CPF, this also runs for records that
    ''' already exist.
    ''' </summary>
    Private Sub CNPJ_LostFocus(sender As Object, e As RoutedEventArgs) Handles CNPJ.LostFocus
        Dim Achados As IQueryable(Of Long)
        Dim Sem_CPF_CNPJ As String, Codigo As Long

        With Controlador.Configuracao

            Sem_CPF_CNPJ = Funcoes.Manuseio_Strings.Limpa_CPF_CNPJ(CNPJ.Text, True)

            If Not Sem_CPF_CNPJ = "" Then

                Achados = (From Cliente In Controlador.Contexto_Lista.Set(Of Cli_For)() _
                           Where (Cliente.CNPJ = Sem_CPF_CNPJ Or Cliente.CNPJ = Controlador.Linha.CNPJ) _
                                        And Cliente.Codigo <> Controlador.Linha.Codigo And Cliente.Codigo > 0 _
                                        Select Codigo_Achado = Cliente.Codigo)

                If Achados.Count > 0 Then
                    Codigo = Achados.FirstOrDefault
                    If Not IsNothing(Codigo) Then
                        CNPJ.Mensagem_Atencao = "O CNPJ informado já está em uso pelo código " & Codigo & " e a tela está configurada para não permitir gravar repetido. Favor corrigir."
                    End If
                End If

            End If

        End With
    End Sub

    Private Sub CEP_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles CEP.Clicou_Lupa
        ' A fresh CEP window is created on each click, and the CEP field and its current text are
        ' passed to it.
        _UC_Cep = New UC_CEP(Ambiente.Estilo_Borda_Fundo_Modulos.Tela_Inteira)

        _UC_Cep.Exibir_Tela_Cep(_Tela_Raiz_Pai, Tela_Em_Si, CEP, CEP.Text)

    End Sub

    Private Sub _UC_Cep_Fechou_Tela() Handles _UC_Cep.Fechou_Tela
        CEP.Focus()
    End Sub

    ''' <summary>
    ''' City search opened from Cidade with the Down arrow.
    ''' </summary>
    Protected WithEvents _Busca_Cidades As S9_Utilitarios_Dados.Tela_Busca_Basicos(Of Cidades, Cidades)


    ''' <summary>
    ''' Opens the city search only when the corporate feature is on and the current branch enables
    ''' Down-arrow search. The filter keeps cities with Ordem above 0 and a non-empty name, and the
    ''' search starts from the typed city text.
    ''' </summary>
    Private Sub Cidade_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Cidade.PreviewKeyDown

        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Exit Sub
        End If

        If e.Key = Key.Down AndAlso Ambiente.Filial_Atual.Instancia.Busca_Cidade_SetaBaixo Then
            _Busca_Cidades = New S9_Utilitarios_Dados.Tela_Busca_Basicos(Of Cidades, Cidades)(Tela_Raiz, Tela_Em_Si,
                       "Cidades - Busca", Me.Estado, Nothing, Me.Cidade.Text, Nothing, Function(A) A.Ordem > 0 And A.Cidade <> "",
                       {"Cidade", "UF", "Ordem"},
                       "Cidade", {"Cidade", "Estado"}, New Double() {300, 100},
                       New Thickness(200, 50, 200, 50),
                       Cidade, False, False, Nothing, Nothing, Ambiente.Estilo_Borda_Fundo_Modulos.Tela_Inteira, 0, True, True, True, "",
                       Nothing, S9DbContext.Modelo_Base.S9_Cidades, Nothing)
        End If

    End Sub

    Private Sub Cidade_LostFocus(sender As Object, e As RoutedEventArgs) Handles Cidade.LostFocus

        ' When the configuration requires a registered city, the typed text is pushed into the
        ' controller before VerificaCidadeCadastrada runs; the IBGE check runs in either case.
        If Controlador.Configuracao.OBRIGA_CIDADE_CADASTRADA Then
            Controlador.Cidade = Cidade.Text
            Controlador.VerificaCidadeCadastrada()
        End If

        Verificar_Codigo_IBGE()
    End Sub

    Private Sub Estado_LostFocus(sender As Object, e As RoutedEventArgs) Handles Estado.LostFocus
        Verificar_Codigo_IBGE()
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' A False result keeps the screen open. Otherwise the screen is hidden by an animation,
        ' and Enviar_Aviso_Fechou_Tela is passed to it as the callback.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, AddressOf Enviar_Aviso_Fechou_Tela, False, Nothing)

    End Sub

    Private Sub UC_Movimento_Edita_Cli_For_Loaded() Handles Me.Loaded
        ' A Static local in an instance method is kept per instance, so Nome gets focus only on
        ' the first Loaded, even though WPF raises Loaded again each time the control re-enters
        ' the visual tree.
        Static Foco As Boolean = False

        If Foco Then Exit Sub
        Foco = True
        Nome.Focus()

    End Sub

    Private Sub DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Save stays enabled exactly while the checker reports changes.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Gravar_Linha signals validation problems by throwing, and setting Ocorreu_Erro tells the
    ''' save button the save failed. On success, focus goes to B_Voltar and tracking restarts from
    ''' the saved values.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        Try

            Gravar_Linha()
            e.Objeto_Foco = B_Voltar
            _DChecker.Start()

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            Dim Ctrl2 As Control

            Ctrl2 = B_Gravar
            e.Ocorreu_Erro = True
            If ex.Nome_Campo = "Nome" Then
                Ctrl2 = Me.Nome
                Nome.Mensagem_Erro = ex.Message
            ElseIf ex.Nome_Campo = "Endereço" Then
                Ctrl2 = Me.Endereco
                Me.Endereco.Mensagem_Erro = ex.Message
            ElseIf ex.Nome_Campo = "Número" Then
                Ctrl2 = Me.Numero
                Me.Numero.Mensagem_Erro = ex.Message
            ElseIf ex.Nome_Campo = "Complemento" Then
                Ctrl2 = Me.Complemento
                Me.Complemento.Mensagem_Erro = ex.Message
            ElseIf ex.Nome_Campo = "Cidade" Then
                Ctrl2 = Me.Cidade
                Me.Cidade.Mensagem_Erro = ex.Message
            ElseIf ex.Nome_Campo = "Estado" Then
                Ctrl2 = Me.Estado
                Me.Estado.Mensagem_Erro = ex.Message
            ElseIf ex.Nome_Campo = "CEP" Then
                Ctrl2 = Me.CEP
                Me.CEP.Mensagem_Erro = ex.Message
            ElseIf ex.Nome_Campo = "Bairro" Then
                Ctrl2 = Me.Bairro
                Me.Bairro.Mensagem_Erro = ex.Message
            ElseIf ex.Nome_Campo = "Fax" Then
                Ctrl2 = Me.Fax
                Me.Fax.Mensagem_Erro = ex.Message
            ElseIf ex.Nome_Campo = "Telefones" Then
                Ctrl2 = Me.Telefone_Principal
                Me.Telefone_Principal.Mensagem_Erro = ex.Message
            ElseIf ex.Nome_Campo = "País" Then
                Ctrl2 = Me.Codigo_Pais
                Me.Codigo_Pais.Mensagem_Erro = ex.Message
            ElseIf ex.Nome_Campo = "CNPJ" Then
                Ctrl2 = Me.CNPJ
                Me.CNPJ.Mensagem_Erro = ex.Message
            ElseIf ex.Nome_Campo = "CPF" Then
                Ctrl2 = Me.CPF
                Me.CPF.Mensagem_Erro = ex.Message
            End If

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                           ex.Message,
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                           Ctrl2, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub

        Catch ex As Excecoes.Validacao.Campo_Incorreto
            Dim Ctrl2 As Control

            Ctrl2 = B_Gravar
            e.Ocorreu_Erro = True
            If ex.Nome_Campo = "Cidade" Then
                Ctrl2 = Me.Cidade
                Me.Cidade.Mensagem_Erro = ex.Message
            ElseIf ex.Nome_Campo = "Estado" Then
                Ctrl2 = Me.Estado
                Me.Estado.Mensagem_Erro = ex.Message
            ElseIf ex.Nome_Campo = "CNPJ" Then
                Ctrl2 = Me.CNPJ
                Me.CNPJ.Mensagem_Erro = ex.Message
            ElseIf ex.Nome_Campo = "CPF" Then
                Ctrl2 = Me.CPF
                Me.CPF.Mensagem_Erro = ex.Message
            End If

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                           ex.Message,
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                           Ctrl2, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub

        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro",
                           ex.Message,
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                           B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Marks the key as handled first and unmarks it only in Case Else, so F2 (save when enabled)
    ''' and Escape (leave when enabled) never reach other handlers.
    ''' </summary>
    Private Sub UC_Movimento_Edita_Cli_For_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        Select Case e.Key

            Case Key.F2
                If B_Gravar.IsEnabled Then
                    B_Gravar.Gravar(False)
                End If

            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    B_Voltar_Click()
                End If

            Case Else
                e.Handled = False

        End Select

        ' F10 arrives as a system key, so it is tested through SystemKey rather than Key.
        If e.SystemKey = Key.F10 Then
            If B_Informacoes.IsEnabled Then
                B_Informacoes_Click()
            End If
            e.Handled = True
        End If

        Dim A As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt)
        Dim S As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Shift) = ModifierKeys.Shift)
        Dim C As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        ' Without Alt, Ctrl with any key but C, X, V or Z is swallowed, as is any key from Key.F1
        ' (90) to Key.F24 (113). With Alt held, every key is swallowed.
        If Not A Then
            If C And Not (e.Key = Key.C Or e.Key = Key.X Or e.Key = Key.V Or e.Key = Key.Z) Then
                e.Handled = True
                Exit Sub
            End If
            If e.Key >= 90 And e.Key <= 113 Then
                e.Handled = True
                Exit Sub
            End If
        Else
            e.Handled = True
        End If

    End Sub


    ''' <summary>
    ''' For a new contact, Nova_Linha is keyed by the subclass's Obter_Ordem_Linha_Atual; for an
    ''' edit, Acha1 moves the contact sub-controller to the row with the same Ordem. The contact
    ''' screen then receives the whole controller.
    ''' </summary>
    Private Sub Adiciona_Edita_Contato(Optional ByRef Selecionado As Cli_For_Contatos = Nothing)
        Dim Contato As Cli_For_Contatos = Selecionado
        Dim Tela As NewContactControl

        If Contato Is Nothing Then
            Controlador.Controlador_Contatos.Nova_Linha(Obter_Ordem_Linha_Atual)
        Else
            Controlador.Controlador_Contatos.Acha1(Function(A) A.Ordem = Contato.Ordem, Nothing, True)
        End If

        Tela = New NewContactControl(Controlador, False, True, Nothing)
        ' When the constructor captured a border style, the contact screen gets the same style.
        If _Estilo_Borda_Externa_Modulo IsNot Nothing Then
            Tela.Borda_Externa.Style = _Estilo_Borda_Externa_Modulo
        End If
        Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() Tela.Nome.Focus(), Nothing, True, Nothing)


        ' Closing the contact screen returns focus to B_Adicionar_Contato, whether a contact was
        ' added or edited.
        AddHandler Tela.Fechou_Tela, Sub()
                                         Me.B_Adicionar_Contato.Focus()
                                     End Sub

    End Sub

    Private Sub Troca_Template(ByVal Nome As String)
        Dim Template As DataTemplate

        ' Checked handlers can fire while the XAML is still loading, before Lista_Contatos is set,
        ' hence this guard.
        If Lista_Contatos Is Nothing Then Exit Sub


        ' FindResource throws when no resource has the given key, so both template names must
        ' exist in the resources. The list then fades in from opacity 0 to 1.
        Template = FindResource(Nome)
        Me.Lista_Contatos.ItemTemplate = Template
        Opacidade.Animar_Opacidade(Lista_Contatos, 0, 1, 150, 0, Nothing, True)
    End Sub


    Private Sub B_Informacoes_Click() Handles B_Informacoes.Click
        Exibir_Tela_Informacoes()
    End Sub

    ''' <summary>
    ''' Finds the JaltaRioListBoxItem around the control that got focus and selects its data item,
    ''' so Edit and Remove act on the row being typed in. Focus outside any item changes nothing.
    ''' </summary>
    Private Sub TextBox_Contato_GotFocus(sender As Object, e As Windows.RoutedEventArgs)
        Dim IListBox = Arvore_Visual.Localiza_Visual_Parent(Of JaltaRioControls.JaltaRioListBoxItem)(e.OriginalSource, Nothing)

        If IListBox Is Nothing Then Exit Sub
        Lista_Contatos.SelectedItem = IListBox.DataContext
    End Sub

#Region "Propriedades de IBGE"
    ''' <summary>
    ''' Only stored and announced here, so bindings update on each change.
    ''' </summary>
    Public Property Exibe_IBGE_OK As Boolean
        Get
            Return _Exibe_IBGE_OK
        End Get
        Set(value As Boolean)
            _Exibe_IBGE_OK = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Exibe_IBGE_OK"))
        End Set
    End Property
    Private _Exibe_IBGE_OK As Boolean


    Public Property Exibe_IBGE_Atencao As Boolean
        Get
            Return _Exibe_IBGE_Atencao
        End Get
        Set(value As Boolean)
            _Exibe_IBGE_Atencao = value
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Exibe_IBGE_Atencao"))
        End Set
    End Property
    Private _Exibe_IBGE_Atencao As Boolean


#End Region


#Region "Métodos Mustinherit"
    ''' <summary>
    ''' The Ordem passed to Nova_Linha when a new contact is created.
    ''' </summary>
    Protected MustOverride Function Obter_Ordem_Linha_Atual() As Long

    ''' <summary>
    ''' Called once from the constructor with the final controller, before the styling, photo and
    ''' IBGE setup.
    ''' </summary>
    Protected MustOverride Sub Carrega_Informacoes_Inicializacao(ByVal Controlador As Tipo)
    ''' <summary>
    ''' Called by the save handler. Validation failures must be thrown as Campo_Obrigatorio_Branco
    ''' or Campo_Incorreto, with Nome_Campo naming the field, so the handler can mark and focus it.
    ''' </summary>
    Public MustOverride Sub Gravar_Linha()
    ''' <summary>
    ''' Builds the country search opened from Codigo_Pais.
    ''' </summary>
    Public MustOverride Function Retorna_Detalhe_Paises() As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Paises, Tipo_Linha)
    ''' <summary>
    ''' Receives the string produced by Le_Foto_JPG, after confirmation when a photo already exists.
    ''' </summary>
    Protected MustOverride Sub Grava_Foto(ByVal Imagem As String)
    ''' <summary>
    ''' Run from the constructor and whenever Cidade or Estado lose focus.
    ''' </summary>
    Public MustOverride Sub Verificar_Codigo_IBGE()
    ''' <summary>
    ''' Run by B_Informacoes and by F10.
    ''' </summary>
    Protected MustOverride Sub Exibir_Tela_Informacoes()

#End Region

End Class

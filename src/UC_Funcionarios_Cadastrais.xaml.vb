' Code-behind for a WPF user control that edits a funcionário's registration fields, working
' almost entirely through the parent screen in Tela_Pai and its Controlador, whose Linha holds the
' row being edited. Handlers either forward to the parent (next-code generation, edit on code
' exit, inactive and super-user toggles, password text) or write lookup results straight into
' Linha. A new-password dialog is shown over the parent's root panel with a wait layer, and is
' torn down through one shared close path. Tela_Pai must be assigned before any handler fires,
' because nearly every handler dereferences it.
Imports S9_Ambiente
Imports S9_Funcoes.Validacao
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Funcoes.WPF
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Microsoft.Win32
Imports System.Timers
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports System.Media
Imports S9_Utilitarios_Dados


Partial Public Class UC_Funcionarios_Cadastrais

#Region "Variaveis"
    Private WithEvents _UC_Nova_Senha As UC_Funcionarios_Cadastrais_Nova_Senha

    Private _Espera As Espera_Cinza
    ''' <summary>
    ''' Created on each CEP lookup click; its events copy the chosen address into Linha and return
    ''' focus to CEP.
    ''' </summary>
    Private WithEvents _UC_Cep As UC_CEP
    ''' <summary>
    ''' Set by a mouse-down on any button inside Codigo and cleared when a next-code request runs;
    ''' it is read only through Botao_Proximo_Codigo_Pressionado.
    ''' </summary>
    Private _Botao_Proximo_Codigo_Pressionado As Boolean = False 'BUG 1733
    ''' <summary>
    ''' Created on each city lookup click; WithEvents lets the selection handler below receive its
    ''' result.
    ''' </summary>
    Private WithEvents _Busca_Cidades As Tela_Busca_Basicos(Of Cidades, Cidades)

    Public Property Tela_Pai As Tela_Funcionarios

#End Region


#Region "Métodos"

    Public ReadOnly Property Botao_Proximo_Codigo_Pressionado As Boolean
        Get
            Return _Botao_Proximo_Codigo_Pressionado
        End Get
    End Property


    ''' <summary>
    ''' Asks the controller for the next free code, but only while Codigo is still empty, so an
    ''' already typed code is never overwritten.
    ''' </summary>
    Protected Friend Sub Codigo_Clicou_Proximo_Codigo() Handles Codigo.Clicou_Proximo_Codigo
        _Botao_Proximo_Codigo_Pressionado = False 'BUG 1733

        If Codigo.Text <> "" Then
            Exit Sub
        End If

        Dim WhereStr As String = ""

        ' When the LanreTor limitation is on and a minimum exists, the search is restricted by a
        ' BETWEEN filter on Codigo built from the configured range.
        If Ambiente.Sistema.Habilita_Limitacao_Funcionario_LanreTor Then
            If Ambiente.LanreTor_Funciomarios_Faixa.Minima IsNot Nothing Then
                WhereStr = "Codigo BETWEEN " & Ambiente.LanreTor_Funciomarios_Faixa.Minima.Value.ToString & " AND " & Ambiente.LanreTor_Funciomarios_Faixa.Maxima.ToString
            End If
        End If

        Tela_Pai.Controlador.Proximo_Codigo(999999, "Codigo", False, 0, "Ordem_Filial", WhereStr, False)

        ' Clamps the generated code into the range. Example: with a range of 100 to 199, a result
        ' of 50 becomes 100 and a result of 250 becomes 199.
        If Ambiente.Sistema.Habilita_Limitacao_Funcionario_LanreTor Then
            If Ambiente.LanreTor_Funciomarios_Faixa.Minima IsNot Nothing Then
                If Tela_Pai.Controlador.Linha.Codigo < Ambiente.LanreTor_Funciomarios_Faixa.Minima.Value Then
                    Tela_Pai.Controlador.Linha.Codigo = Ambiente.LanreTor_Funciomarios_Faixa.Minima.Value
                End If

                If Tela_Pai.Controlador.Linha.Codigo > Ambiente.LanreTor_Funciomarios_Faixa.Maxima Then
                    Tela_Pai.Controlador.Linha.Codigo = Ambiente.LanreTor_Funciomarios_Faixa.Maxima
                End If
            End If
        End If

        ' Focusing Codigo and then Nome makes Codigo lose focus, which runs Codigo_LostFocus with
        ' the new code and a non-button focused element.
        Codigo.Focus()
        Nome.Focus()
    End Sub

    Private Sub Codigo_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Codigo.PreviewMouseLeftButtonDown
        ' Walks up the visual tree from the clicked element and sets the flag only if a Button
        ' ancestor is found, so clicks on the text area itself are ignored.
        If Not TypeOf e.OriginalSource Is UIElement Then Exit Sub

        Dim Botao As UIElement = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Button)(e.OriginalSource, Nothing)
        If Botao Is Nothing Then Exit Sub
        If Not TypeOf Botao Is Button Then Exit Sub

        _Botao_Proximo_Codigo_Pressionado = True
    End Sub

    Private Sub Nacionalidade_Codigo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Nacionalidade_Codigo.Clicou_Lupa
        '' NACIONALIDADE - BUSCA (1 de 1)

        With Tela_Pai
            ' Opens the country search over the parent's root panel, seeded with the current
            ' Nacionalidade_Codigo text and bound back to that field.
            .Controlador.Detalhe_Pais.Selecionar(.Tela_Raiz, .Tela_Em_Si, "Nacionalidade - Busca", CEP, Nothing, Nacionalidade_Codigo.Text,
                                                 Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(150, 50, 150, 50),
                                                 Nacionalidade_Codigo, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao_Busca_Tela_Cheia,
                                                 Nothing, 0, True, True, True, "")
        End With

    End Sub

#End Region

#Region "Métodos de Interface"

    Private Sub Senha_PasswordChanged(sender As Object, e As RoutedEventArgs) Handles Senha.PasswordChanged
        ' Every keystroke pushes the plain password to the controller; the confirm handler below
        ' reuses this path.
        Tela_Pai.Controlador.Informar_Senha(Senha.Password)
    End Sub

    Private Sub Codigo_LostFocus(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Codigo.LostFocus
        ' Loads the record for the typed code only when the field is enabled and holds a number of
        ' at least 1.
        If Codigo.IsEnabled = False Then Exit Sub
        If Not IsNumeric(Codigo.Text) Then Exit Sub
        If Val(Codigo.Text) < 1 Then Exit Sub
        ' The destination button decides: moving to Novo or Voltar skips loading, and moving to
        ' Gravar loads only when Busca_Codigo_Repitido returns True for that code.
        If TypeOf Keyboard.FocusedElement Is Button Then
            Select Case DirectCast(Keyboard.FocusedElement, Button).Name
                Case Tela_Pai.B_Novo.Name
                    'Já está indo para um novo cadastro, não há porque chamar o Editar
                    Exit Sub

                Case Tela_Pai.B_Gravar.Name
                    If Not Tela_Pai.Controlador.Busca_Codigo_Repitido(Val(Codigo.Text)) Then
                        Exit Sub
                    End If

                Case Tela_Pai.B_Voltar.Name
                    Exit Sub
            End Select
        End If

        Tela_Pai.Editar(Codigo.Text, True, Codigo.Text, False)

    End Sub

    Private Sub Inativo_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Inativo.Checked
        Tela_Pai.Sobe_Desce_Inativo(True)
    End Sub

    Private Sub Inativo_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Inativo.Unchecked
        Tela_Pai.Sobe_Desce_Inativo(False)
    End Sub
    
    Private Sub UC_Funcionarios_Geral_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Codigo.Focus()
    End Sub

    Private Sub Codigo_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Codigo.TextChanged
        ' Any edit clears both the error and the warning shown on Codigo.
        Codigo.Mensagem_Erro = ""
        Codigo.Mensagem_Atencao = ""
    End Sub

    Private Sub Codigo_PreviewTextInput(sender As Object, e As Input.TextCompositionEventArgs) Handles Codigo.PreviewTextInput
        ' Input is rejected when Verifica_Tecla_Integer returns an empty string for the typed
        ' text.
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then e.Handled = True Else Exit Sub
    End Sub

    ''' <summary>
    ''' Checking super-user calls Desce_Super on the parent and unchecking calls Sobe_Superusuario.
    ''' </summary>
    Private Sub SuperUsuario_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles SuperUsuario.Checked
        Tela_Pai.Desce_Super()
    End Sub

    Private Sub SuperUsuario_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles SuperUsuario.Unchecked
        Tela_Pai.Sobe_Superusuario()
    End Sub

    Private Sub B_Nova_Senha_Click(sender As Object, e As RoutedEventArgs) Handles B_Nova_Senha.Click
        ' Both the wait layer and the dialog start transparent and fade in over 300; the dialog is
        ' added after the wait layer, so it sits above it, while the form underneath is disabled.
        _UC_Nova_Senha = New UC_Funcionarios_Cadastrais_Nova_Senha(Me)
        _Espera = New Espera_Cinza
        _UC_Nova_Senha.Opacity = 0
        _Espera.Opacity = 0

        Tela_Pai.Tela_Em_Si.IsEnabled = False
        Tela_Pai.Tela_Raiz.Children.Add(_Espera)
        Tela_Pai.Tela_Raiz.Children.Add(_UC_Nova_Senha)

        _Espera.Exibir(300, 0, Nothing, True)
        ' Once shown, focus goes to the current-password box if it is enabled, otherwise to the
        ' new-password box.
        _UC_Nova_Senha.Exibir(300, 0, Sub()
                                          _UC_Nova_Senha.Focus()
                                          If _UC_Nova_Senha.Senha_Atual.IsEnabled Then
                                              _UC_Nova_Senha.Senha_Atual.Focus()
                                          Else
                                              _UC_Nova_Senha.Nova_Senha.Focus()
                                          End If
                                      End Sub, True)

    End Sub

    Private Sub _UC_Nova_Senha_Cancelou_Alteracao() Handles _UC_Nova_Senha.Cancelou_Alteracao
        Tela_Pai.Tela_Em_Si.IsEnabled = True
        ' The fade-out callback removes both elements from the root panel, re-enables Gravar and
        ' clears both fields, so the next click builds a fresh dialog.
        _UC_Nova_Senha.Ocultar(300, 0, Sub()
                                           Tela_Pai.Tela_Raiz.Children.Remove(_Espera)
                                           Tela_Pai.Tela_Raiz.Children.Remove(_UC_Nova_Senha)
                                           B_Nova_Senha.Focus()
                                           Tela_Pai.B_Gravar.IsEnabled = True

                                           _Espera = Nothing
                                           _UC_Nova_Senha = Nothing
                                       End Sub, True)

        _Espera.Ocultar(300, 0, Nothing, True)

    End Sub

    Private Sub _UC_Nova_Senha_Confirmou_Alteracao() Handles _UC_Nova_Senha.Confirmou_Alteracao
        ' Copies the new password into Senha and forwards it to the controller, then stores the
        ' Criptografa_Texto2 result in Linha.Senha and the expiry flag in Linha.Senha_Expirada.
        Senha.Password = _UC_Nova_Senha.Nova_Senha.Password
        Senha_PasswordChanged(Nothing, New RoutedEventArgs)
        Tela_Pai.Controlador.Linha.Senha_Expirada = _UC_Nova_Senha.Senha_Expirada.IsChecked
        Tela_Pai.Controlador.Linha.Senha = JaltaRio_Funcoes.Extensoes_Criptografia_Shop8.Criptografa_Texto2(Senha.Password)
        Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Senha alterada com sucesso. Não esqueça de gravar o cadastro do funcionário.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Padrao_Pequeno, Nothing, B_Nova_Senha, Nothing, "", TextAlignment.Center, False, True, False)
        ' Closes the dialog through the cancel path, so confirm and cancel share the same
        ' teardown.
        _UC_Nova_Senha_Cancelou_Alteracao()
    End Sub

    Private Sub Nome_LostFocus(sender As Object, e As RoutedEventArgs) Handles Nome.LostFocus
        ' The duplicate-name warning is checked only while Linha.Ordem is 0; a returned code of 0
        ' means no other record uses the name.
        If Tela_Pai.Controlador.Linha.Ordem <> 0 Then Exit Sub

        Dim Cod As Int64 = Tela_Pai.Controlador.Busca_Nome_Repetido(Nome.Text)
        If Cod = 0 Then
            Nome.Mensagem_Atencao = ""
        Else
            Nome.Mensagem_Atencao = "O nome digitado já está em uso pelo código " & Cod & "."
        End If

    End Sub

    Private Sub Apelido_LostFocus(sender As Object, e As RoutedEventArgs) Handles Apelido.LostFocus
        Dim Cod As Int64 = Tela_Pai.Controlador.Busca_Apelido_Repetido(Apelido.Text)
        ' A match on the row's own code is not treated as a duplicate, so re-saving an existing
        ' funcionário shows no warning.
        If Cod = 0 OrElse Cod = Tela_Pai.Controlador.Linha.Codigo Then
            Apelido.Mensagem_Atencao = ""
        Else
            Apelido.Mensagem_Atencao = "O apelido digitado já está em uso pelo código " & Cod & "."
        End If

    End Sub

    Private Sub CEP_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles CEP.Clicou_Lupa
        _UC_Cep = New UC_CEP(Ambiente.Estilo_Borda_Fundo_Modulos.Padrao_Busca_Tela_Cheia)
        _UC_Cep.Exibir_Tela_Cep(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Me.CEP, Me.CEP.Text)

    End Sub

    Private Sub UC_CEP_Concluiu_Pesquisa(Cep_Selecionado As Logradouros_Detalhe) Handles _UC_Cep.Concluiu_Pesquisa_Cep
        Tela_Pai.Controlador.Linha.CEP = Cep_Selecionado.Cep
        ' The address text is cut to its first 50 characters before being stored; the other fields
        ' are copied unchanged.
        Tela_Pai.Controlador.Linha.Endereco = Left(Cep_Selecionado.Tipo_Endereco, 50)
        Tela_Pai.Controlador.Linha.Bairro = Cep_Selecionado.Bairro
        Tela_Pai.Controlador.Linha.Cidade = Cep_Selecionado.Cidade
        Tela_Pai.Controlador.Linha.Estado = Cep_Selecionado.Estado
    End Sub

    Private Sub _UC_Cep_Fechou_Tela() Handles _UC_Cep.Fechou_Tela
        CEP.Focus()
    End Sub

    Private Sub Cidade_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Cidade.Clicou_Lupa
        'Se não tem corporativo não permitir que escolha cidades diferentes da(s) cidade(s) das filiais
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Exit Sub
        End If

        ' Lists only cities with Ordem above 0 and a non-empty name, sorted by Cidade, and sends
        ' the choice back to the Cidade field.
        _Busca_Cidades = New Tela_Busca_Basicos(Of Cidades, Cidades)(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Cidades - Busca", Estado, _
                                                                     Nothing, Cidade.Text, Nothing, Function(A As Cidades) A.Ordem > 0 And A.Cidade <> "",
                                                                     {"Cidade", "UF", "Ordem"}, "Cidade", {"Cidade", "Estado"}, {300, 100}, New Thickness(200, 50, 200, 50),
                                                                     Me.Cidade, False, False, Nothing, Nothing, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao_Busca_Tela_Cheia,
                                                                     0, True, True, True, "", Nothing, S9DbContext.Modelo_Base.Basicos, Nothing)
    End Sub

    Private Sub _Busca_Cidades_Selecionou_Cidade(Cidade_Selecionada As List(Of Cidades)) Handles _Busca_Cidades.Selecionou_Entidade
        ' Only the first selected city is used, for both the city name and its UF.
        Tela_Pai.Controlador.Linha.Cidade = Cidade_Selecionada.First.Cidade
        Tela_Pai.Controlador.Linha.Estado = Cidade_Selecionada.First.UF
    End Sub

    Dim _Ajuda_Propriedades As Ajuda_Funcionarios_Propriedades
    Private Sub B_Ajuda_Propriedades_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Propriedades.MouseUp
        ' Opens a new help popup only when none exists or the previous one is closed, so repeated
        ' clicks do not stack popups.
        If _Ajuda_Propriedades Is Nothing OrElse _Ajuda_Propriedades.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Propriedades = New Ajuda_Funcionarios_Propriedades
            _Ajuda_Propriedades.Mostrar(Me, B_Ajuda_Propriedades, Nothing)
        End If
    End Sub


#End Region

End Class

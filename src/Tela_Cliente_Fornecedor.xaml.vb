' Client/supplier registration user control that turns keystrokes into the actions of its buttons
' and menus, sets itself up the first time it loads, and keeps the save button and status markers
' in step with its data. Loaded adjusts two icon margins on every load, but a static flag lets the
' rest of the setup run only once per instance. That setup runs the dirty checker, whose
' DirtyChanged event then drives whether saving is possible. In fiscal mode it also removes
' several menu items and collapses tabs and inner controls. The status rectangles' hit-test
' changes are turned into the matching Sobe/Desce calls.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_DirtyChecker
Imports GrapeCity.ActiveReports
Imports System.Windows.Ink
Imports System.Drawing
Imports S9_Email
Imports S9_Funcoes
Imports TXTextControl.DocumentServer
Imports System.Drawing.Printing

Partial Public Class Tela_Cli_For
    Inherits System.Windows.Controls.UserControl

#Region " Variaveis "

#End Region

#Region " Eventos Locais "

#Region " Teclado "

    Private Sub Tela_Cli_For_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        Dim ControlPressionado As Boolean = Teclado.IsKeyDown(Keyboard.PrimaryDevice, Teclado.Teclas_Sistema.Control)

        ' The key is marked handled up front, and every branch that matches nothing sets it back
        ' to False, so unused keys keep routing to other handlers.
        e.Handled = True

        ' Select Case True takes the first true case, so Ctrl has priority: Ctrl+F2, for example,
        ' falls into the Ctrl branch, is left unhandled and does not save.
        Select Case True

            Case ControlPressionado
                Select Case e.Key
                    Case Key.P
                        ' Ctrl+P acts only while the Codigo field is enabled; otherwise the key is
                        ' still marked handled and nothing happens.
                        If _UC_Cadastrais.Codigo.IsEnabled Then _UC_Cadastrais.Menu_Proxico_Codigo_Click()
                    Case Else
                        e.Handled = False
                End Select

            ' WPF reports F10 as a system key, so it is read from SystemKey rather than Key.
            Case e.SystemKey = Key.F10
                If B_Informacoes.IsEnabled Then B_Informacoes_Click()

            Case Else
                Select Case e.Key
                    Case Key.F1
                        Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
                    Case Key.F2
                        If B_Gravar.IsEnabled Then
                            B_Gravar.Focus()
                            ' Focusing the button first takes focus away from the field being
                            ' edited, so any edit applied when focus leaves is in place before
                            ' saving.
                            B_Gravar.Gravar(False)
                        End If

                    Case Key.F5
                        ' F5 needs the button to be both enabled and visible, so it does nothing
                        ' where the Novo button is hidden.
                        If B_Novo.IsEnabled AndAlso B_Novo.Visibility = Visibility.Visible Then
                            B_Novo_Click()
                        End If

                    Case Key.Escape
                        Cabecalho.Fechar()

                    Case Key.F11
                        ' F11 only goes back when there is a parent screen to return to.
                        If B_Voltar.IsEnabled AndAlso Tela_Pai IsNot Nothing Then B_Voltar_Click()

                    Case Else
                        e.Handled = False
                End Select

                ' This flag is reset after every key that reaches this branch, handled or not, but
                ' not after Ctrl combinations or F10.
                Anula_LostFocus_Codigo = False
        End Select
    End Sub

#End Region

#Region " Carregar e Descarregar "

    Private Sub Tela_Cli_For_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' When Tela_Pai is Nothing the comparison gives Nothing, which is treated as False, so the
        ' undocked margins are used.
        If Tela_Pai?.Acoplado = True Then
            Icone_Ultima_Compra.Margin = New Thickness(0, 50, -20, 0)
            Icone_Data_Cadastro.Margin = New Thickness(0, 97, -17, 0)
        Else
            Icone_Ultima_Compra.Margin = New Thickness(0, 150, 45, 0)
            Icone_Data_Cadastro.Margin = New Thickness(0, 197, 42, 0)
        End If

        ' A Static local in an instance method keeps its value per instance between calls, so a
        ' later Loaded only redoes the margins above.
        Static JaCarregou As Boolean = False

        If JaCarregou Then Exit Sub
        JaCarregou = True

        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Cabecalho.Mostra_Acoplar_Desacoplar = False
        End If

        Setar_Foco(0, False)

        Iniciar_DirtyChecker()

        Libera_Abas_Obrigatorias()

        '========== Tratamentos do modo fiscal =============
        If S9_Ambiente.Ambiente.Fiscal.Geral.Executando_Fiscal Then

            Tornar_Collapsed(B_Informacoes)

            MenuItem_Opcoes_Clientes.Items.Remove(Menu_Documentos)
            MenuItem_Opcoes_Clientes.Items.Remove(Menu_Alterar_Vendedor)
            MenuItem_Opcoes_Clientes.Items.Remove(Menu_Configurar_Tela)
            MenuItem_Opcoes_Clientes.Items.Remove(Menu_Incluir_MalaDireta)

            Tornar_Collapsed(InvoiceTab)
            Tornar_Collapsed(Aba_Entrega)
            Tornar_Collapsed(Aba_Empresarial)
            Tornar_Collapsed(Aba_Cobranca)
            Tornar_Collapsed(Aba_Efetuados)
            Tornar_Collapsed(Aba_Adicionais)
            Tornar_Collapsed(Aba_Credito)
            Tornar_Collapsed(Aba_Mala_Direta)

            'Controle de Qualidade'
            Tornar_Collapsed(UC_Cadastrais.SPC)
            Tornar_Collapsed(UC_Cadastrais.Grid_Contatos_Externo)

            Tornar_Collapsed(UC_Saidas.Configuracao_Telas_De_Saidas_Grid)
            Tornar_Collapsed(UC_Saidas.Desconto_Cliente_Texto)
            Tornar_Collapsed(UC_Saidas.Desconto_Cliente)
            Tornar_Collapsed(UC_Saidas.Data_Analise_Panel)
            Tornar_Collapsed(UC_Saidas.Data_Analise)
            Tornar_Collapsed(UC_Saidas.Data_Validade_Panel)
            Tornar_Collapsed(UC_Saidas.Data_Validade)
            Tornar_Collapsed(UC_Saidas.Grid_Fidelidade)

            Tornar_Collapsed(UC_Vendedores.Vendedor_Exclusivo_Panel)
            Tornar_Collapsed(UC_Vendedores.Tecnico_Exclusivo_Panel)
            Tornar_Collapsed(UC_Vendedores.Visita_Do_Vendendor_Grid)

        End If
    End Sub

    'Esse eu uso, o Collapsed muda muito o layout...
    Private Sub Tornar_Hidden(ByVal Elemento As FrameworkElement)

        'O foco talvez precise ir para o proximo elemento visivel...

        System.Windows.Data.BindingOperations.ClearBinding(Elemento, VisibilityProperty)
        Elemento.Visibility = Visibility.Hidden
    End Sub


    'Uso onde não tenho problema de Layout...
    Private Sub Tornar_Collapsed(ByVal Elemento As FrameworkElement)

        ' Removing the binding first keeps the element collapsed, since no binding remains to set
        ' Visibility back or to receive this value.
        System.Windows.Data.BindingOperations.ClearBinding(Elemento, VisibilityProperty)
        Elemento.Visibility = Visibility.Collapsed

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles DChecker.DirtyChanged

        ' Save is enabled only while the dirty checker reports changes, which also makes F2 do
        ' nothing on a clean record.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' The new hit-test value is ignored here; whether the marker goes up or down depends only on
    ''' the record's pending credit form flag.
    ''' </summary>
    Private Sub Rec_Aguardando_Analise_IsHitTestVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Rec_Aguardando_Analise.IsHitTestVisibleChanged
        '' Escondendo a possibilidade do usuário alterar a ficha de Credito caso ela esteja aprovada...
        If _Controlador_Cli_For.Linha.Ficha_Credito_Pendente Then
            Desce_Aguardando_Analise()
        Else
            Sobe_Aguardando_Analise()
        End If
    End Sub

    ''' <summary>
    ''' Unlike the handler above, this one and the two below have no Handles clause and read the
    ''' current IsHitTestVisible: True calls Sobe, False calls Desce.
    ''' </summary>
    Private Sub Rec_Bloqueado_IsHitTestVisibleChanged()
        If Rec_Bloqueado.IsHitTestVisible = True Then
            Sobe_Bloqueado()
        Else
            Desce_Bloqueado()
        End If
    End Sub

    Private Sub Rec_Inativo_IsHitTestVisibleChanged()
        If Rec_Inativo.IsHitTestVisible = True Then
            Sobe_Inativo()
        Else
            Desce_Inativo()
        End If
    End Sub

    Private Sub Rec_SPC_IsHitTestVisibleChanged()
        If Rec_SPC.IsHitTestVisible = True Then
            Sobe_SPC()
        Else
            Desce_SPC()
        End If
    End Sub

#End Region

#End Region

#Region " Propriedades Internas "

#End Region

End Class

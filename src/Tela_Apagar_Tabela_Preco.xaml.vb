' A dockable WPF screen for deleting a selected price table after the user confirms. Clicking the
' delete button or pressing F5 opens a Sim/Não dialog, and on "Sim" a circular wait overlay is
' shown. The controller's selected order is then checked, and the controller's deletion is started
' with Exclusao_Terminou subscribed to its completion. Errors hide the overlay and show the
' message in a dialog pointed at the offending control. The controller is created lazily and
' serves as the data context.
Imports S9_Classes
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports JaltaRioControls
Imports JaltaRioControls.ComboboxFonte
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class Tela_Apagar_Tabela_Preco
        Inherits JaltaRioTela_Acoplavel

#Region "Atributos"
        Private _Controlador As Classe_Apagar_Tabela_Preco

        ''' <summary>
        ''' One overlay instance is shown on confirmation and hidden either by the completion
        ''' handler or by the error path.
        ''' </summary>
        Private _Espera_Circular_Apagar_Tabelas As Espera_Circular = New Espera_Circular

        ''' <summary>
        ''' WithEvents lets each new dialog assigned here raise Dialogo_Concluido into the handler
        ''' below.
        ''' </summary>
        Private WithEvents _Dialogo_Apagar_Tabela As Dialogo
#End Region
#Region "Construtores"
        Public Sub New()

            InitializeComponent()
            '________________________  CONTROLADOR  _______________________

            Me.DataContext = Controlador

        End Sub

#End Region 'OK
#Region "Propriedades"
        Public ReadOnly Property Controlador As Classe_Apagar_Tabela_Preco
            Get
                If _Controlador Is Nothing Then
                    _Controlador = New Classe_Apagar_Tabela_Preco()
                End If
                Return _Controlador

            End Get

        End Property
#End Region 'OK
#Region "Sub Novo"
        Private Sub B_Apagar_Click() Handles B_Apagar.Click

            ' The answer arrives later through _Dialogo_Apagar_Tabela_Dialogo_Concluido, not as a
            ' return value here.
            _Dialogo_Apagar_Tabela = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção",
                                              "Deseja realmente apagar esta Tabela de Preço?",
                                              New String() {"Sim", "Não"}, New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não")


        End Sub
        Private Sub _Dialogo_Apagar_Tabela_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Apagar_Tabela.Dialogo_Concluido

            ' Any button other than "Sim" ends here, before the overlay is shown.
            If Dialogo.Botao_Selecionado <> "Sim" Then
                Exit Sub
            End If
            Exibir_Tela(_Espera_Circular_Apagar_Tabelas, Tela_Raiz, Tela_Em_Si, True)

            Dim mens_erro As String
            Dim Controle_Erro As Control = B_Apagar
            Try

                ' An order of 0 is treated as no table chosen, and the catch below marks the combo
                ' with the error.
                If Controlador.Ordem_Tabela_Preco = 0 Then
                    Throw New Campo_Obrigatorio_Branco("Tabela de Preço")
                End If

                ' Removing before adding keeps a single subscription across repeated deletions, so
                ' the completion handler runs once per event.
                RemoveHandler Controlador.Exclusao_Terminou, AddressOf Exclusao_Terminou
                AddHandler Controlador.Exclusao_Terminou, AddressOf Exclusao_Terminou
                Controlador.Apagar_Tabela_Preco()

                ' On success the overlay stays up until Exclusao_Terminou hides it.
                Exit Sub

            Catch ex As Campo_Obrigatorio_Branco
                mens_erro = ex.Message
                Select Case ex.Nome_Campo
                    Case "Tabela de Preço"
                        Combo_Tabela_Preco.Mensagem_Erro = mens_erro
                        Controle_Erro = Combo_Tabela_Preco

                End Select
            Catch ex As Exception
                mens_erro = ex.Message

            End Try

            ' Reached only when an exception was caught.
            Ocultar_Tela(_Espera_Circular_Apagar_Tabelas)
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", mens_erro, , , , , , , Controle_Erro)

        End Sub


#End Region 'OK
#Region "Subs Private"
        Private Sub Exclusao_Terminou()
            ' The UI updates go through the Dispatcher so the combo and overlay are touched on the
            ' UI thread, whatever thread raises the event.
            Dispatcher.BeginInvoke(Sub()

                                       Combo_Tabela_Preco.SelectedIndex = 0

                                       Ocultar_Tela(_Espera_Circular_Apagar_Tabelas)
                                   End Sub)
        End Sub

#End Region 'OK
#Region "Eventos"
        Private Sub Tela_Apagar_Tabela_Preco_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
            ' The key is marked handled first and released in Case Else, so only F5 is consumed
            ' and other keys keep routing.
            e.Handled = True
            Select Case e.Key
                Case Key.F5
                    B_Apagar_Click()

                Case Else
                    e.Handled = False

            End Select
        End Sub
        Private Sub Tela_Apagar_Tabela_Preco_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
            Combo_Tabela_Preco.Focus()
        End Sub

#End Region 'OK
    End Class

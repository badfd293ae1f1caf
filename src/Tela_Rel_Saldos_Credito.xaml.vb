' Report screen for credit balances. The controller object is the screen's data context, and the
' constructor seeds it with the origin screen and the current branch. The branch lookup opens a
' search screen inside Tela_Raiz, and the screen resizes with animations while that search screen
' is shown and again when it closes. Selecting a branch writes its values back into the
' controller. Ctrl+P, Escape and the control buttons give keyboard and window handling.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class Tela_Rel_Saldos_Credito

    ''' <summary>
    ''' Created when the field initialises, before the constructor runs, so the constructor can fill
    ''' it in. Every binding in the view resolves against this object.
    ''' </summary>
    Public Controlador As Classe_Saldos_Creditos_Relatorio = New S9_Classes.Classe_Saldos_Creditos_Relatorio

    Private WithEvents _Busca_Basico_Filiais As Tela_Busca_Basicos(Of Filiais, Filiais)
    Private Tempo As Decimal = 100

    Public Sub New(Titulo As String,
                   Tela_Relatorio As S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        ' Adicione qualquer inicialização após a chamada InitializeComponent().

        DataContext = Controlador

        Controlador.Tela_Relatorio = Tela_Relatorio

        ' Starts the branch filter at the current branch's code, so the report has a branch before
        ' the user picks one.
        Controlador.Detalhe_Filial.Valor_Chave = S9_Ambiente.Ambiente.Filial_Atual.Instancia.Codigo

        Txt_Titulo.Text = Titulo

    End Sub

    Private Async Sub btnImprimir_Click() Handles btnImprimir.Click

        Controlador.Abrir_Relatorio_Saldos_Credito()

    End Sub

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Filial.Clicou_Lupa

        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz,
                                        Tela_Em_Si,
                                        "Filiais - Busca",
                                        Text_Filial,
                                        Nothing,
                                        Text_Filial.Text,
                                        Nothing,
                                        Nothing, Nothing,
                                        "", Nothing, Nothing, New Thickness, Nothing)

        Dim Tela_Pesquisa As Tela_Busca_Basicos(Of Filiais, Filiais)

        ' Matches the exact generic type only, not subclasses. FirstOrDefault gives Nothing when
        ' Selecionar added no search screen, and then no resizing is set up.
        Tela_Pesquisa = Tela_Raiz.Children.Cast(Of UIElement).Select(Function(telas) telas).Where(Function(telas) telas.GetType Is GetType(Tela_Busca_Basicos(Of Filiais, Filiais))).Select(Function(telas) telas).FirstOrDefault

        If Tela_Pesquisa IsNot Nothing Then

            Dim Owner As Window = Janela_Responsavel
            Dim Target As FrameworkElement = Me
            ' The search screen needs 370 by 430 plus its own padding. For example, top and bottom
            ' padding of 10 give a target height of 390.
            Dim TargetHeight As Decimal = CDec(370 + (Tela_Pesquisa.Padding.Top + Tela_Pesquisa.Padding.Bottom))
            Dim TargetWidth As Decimal = CDec(430 + (Tela_Pesquisa.Padding.Right + Tela_Pesquisa.Padding.Left))

            ' When the search screen leaves the tree, the screen shrinks back to Tela_Raiz's
            ' minimum size. The completion callbacks then pin Height and Width to that minimum.
            AddHandler Tela_Pesquisa.Unloaded, Sub()
                                                   Animar_Altura(Target, CInt(Target.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0,
                                                                 Sub() Target.Height = Tela_Raiz.MinHeight, True)
                                                   Animar_Largura(Target, CInt(Target.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0,
                                                                  Sub() Target.Width = Tela_Raiz.MinWidth, True)
                                               End Sub

            ' Each animation's completion callback sets one dimension on this screen and one on
            ' the owner. The owner is changed only when it is the host window type.
            AddHandler Tela_Pesquisa.Loaded, Sub()
                                                 Animar_Altura(Target, CInt(Target.ActualHeight), CInt(TargetHeight), Nothing, 100, 0,
                                                               Sub()
                                                                   Target.Height = CDbl(TargetHeight)
                                                                   If TypeOf Owner Is JaltaRioJanela_Host Then
                                                                       Owner.Width = CDbl(TargetWidth)
                                                                   End If
                                                               End Sub, False)
                                                 Animar_Largura(Target, CInt(Target.ActualWidth), CInt(TargetWidth), Nothing, 100, 0,
                                                                Sub()
                                                                    Target.Width = CDbl(TargetWidth)
                                                                    If TypeOf Owner Is JaltaRioJanela_Host Then
                                                                        Owner.Height = CDbl(TargetHeight)
                                                                    End If
                                                                End Sub, False)
                                             End Sub

        End If

    End Sub

    Private Sub _Busca_Basico_Filiais_Selecionou_Entidade(Entidades_Selecionada As List(Of Filiais)) Handles _Busca_Basico_Filiais.Selecionou_Entidade

        If Entidades_Selecionada IsNot Nothing Then
            ' The flag is raised while the order, code and name are written and lowered
            ' afterwards. Only the first selected entity is used, and an empty list would make
            ' First throw.
            Controlador.Detalhe_Filial.Desabilita_Buscas = True
            Controlador.Detalhe_Filial.Valor_Salvar = Entidades_Selecionada.First.Ordem
            Controlador.Detalhe_Filial.Valor_Chave = Entidades_Selecionada.First.Codigo
            Controlador.Detalhe_Filial.Valor_Detalhe = Entidades_Selecionada.First.Nome
            Controlador.Detalhe_Filial.Desabilita_Buscas = False
        End If

    End Sub

    Private Sub Tela_Rel_Saldos_Credito_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front and released in Case Else and for a plain P
        ' without Ctrl.
        e.Handled = True

        ' The And mask tests only the Control bit, so Ctrl+Shift+P still counts as Ctrl.
        Dim Tecla_Ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P

                If Tecla_Ctrl = True Then
                    If btnImprimir.IsEnabled = True Then
                        ' Runs the same path as a click, but only while the button is enabled.
                        Call btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.Escape

                ' Escape closes through the control buttons rather than directly.
                Botoes_Controle_Tela.Fechar()

            Case Else

                e.Handled = False

        End Select


    End Sub

    Private Sub Tela_Rel_Saldos_Credito_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local lives as long as this instance, so focus goes to the branch field on the
        ' first Loaded only. Later Loaded events, such as after docking, leave focus alone.
        Static jaEntrou As Boolean = False

        If jaEntrou Then
            Exit Sub
        End If

        jaEntrou = True

        Text_Filial.Focus()

    End Sub

#Region "Controle de Tela"

    Private Sub Botoes_Controle_Tela_Antes_Acoplar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Acoplar

        Dim Janela_Rsponsavel As Window = Janela_Responsavel

        If TypeOf Janela_Rsponsavel Is JaltaRioJanela_Host Then
            ' Before docking, a host window is made non-resizable. Any other owner keeps its
            ' resize mode.
            Janela_Rsponsavel.ResizeMode = Windows.ResizeMode.NoResize
        End If

    End Sub
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

        ' Marking the double-click handled during the preview phase stops it from reaching the
        ' control buttons.
        e.Handled = True

    End Sub

#End Region


End Class

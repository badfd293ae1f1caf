' Code-behind for a window whose two tabs, Aba_Gerar_Arquivo and Aba_Arquivo_Retorno, are each
' backed by a user control. The constructor fetches both controls from Slider_Menu and sets their
' Tela_Pai to this window. The KeyDown handler then routes F2, F5 and Escape to the control of the
' selected tab, or to Botoes_Controle_Tela.
Imports System.Windows
Imports JaltaRioControls
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes

Public Class FciFileScreen

#Region " Atributos "

    Private _UC_Gerar As UC_Arquivo_FCI_Gerar
    Private _UC_Retorno As UC_Arquivo_FCI_Retorno

#End Region


    ' Gets
    Public ReadOnly Property UC_Gerar As UC_Arquivo_FCI_Gerar
        Get
            Return _UC_Gerar
        End Get
    End Property
    Public ReadOnly Property UC_Retorno As UC_Arquivo_FCI_Retorno
        Get
            Return _UC_Retorno
        End Get
    End Property
    Public Sub New()

        ' InitializeComponent must run first so that the named elements from the markup exist
        ' before the constructor uses them.
        MyClass.InitializeComponent()


        _UC_Gerar = Slider_Menu.Retorna_UserControl(Of UC_Arquivo_FCI_Gerar)()
        _UC_Gerar.Tela_Pai = Me

        _UC_Retorno = Slider_Menu.Retorna_UserControl(Of UC_Arquivo_FCI_Retorno)()
        _UC_Retorno.Tela_Pai = Me

    End Sub

#Region "KEY DOWN"
    ''' <summary>
    ''' Handled is set at the start and reset only in Case Else. F2, F5 and Escape are therefore
    ''' consumed even when a tab or IsEnabled check fails and nothing runs, while other keys keep
    ''' propagating.
    ''' </summary>
    Private Sub Tela_Arquivo_FCI_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        Select Case e.Key

            Case Key.F2

                If Aba_Arquivo_Retorno.IsSelected Then

                    ' Salvar somente se estiver ativo
                    If UC_Retorno.B_Gravar.IsEnabled Then

                        UC_Retorno.B_Gravar.Focus()
                        UC_Retorno.Gravar_Produtos()

                    End If

                ElseIf Aba_Gerar_Arquivo.IsSelected Then

                    ' Salvar somente se estiver ativo
                    If UC_Gerar.B_Gravar.IsEnabled Then

                        UC_Gerar.B_Gravar.Focus()
                        UC_Gerar.Gravar_Produtos()

                    End If
                End If

            Case Key.F5

                ' F5 acts only on the return tab, so on the generate tab the key is swallowed with
                ' no effect.
                If Aba_Arquivo_Retorno.IsSelected Then

                    ' Limpar Campos
                    If UC_Retorno.B_Limpar.IsEnabled Then

                        UC_Retorno.B_Limpar.Focus()
                        UC_Retorno.Limpar_Campos()

                    End If

                End If

            Case Key.Escape

                'fecha a tela
                If Tela_Em_Si_Arquivo_FCI.IsEnabled = True Then

                    'chama método de fechamento da tela
                    Botoes_Controle_Tela.Fechar()

                End If

            Case Else
                e.Handled = False

        End Select

    End Sub

#End Region

End Class

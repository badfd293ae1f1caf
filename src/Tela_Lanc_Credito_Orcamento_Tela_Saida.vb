' An overlay screen for entering a customer's credit with the company. Filial, customer, date and
' action are locked, and the search, print, new and results controls are hidden. The level-3
' chart-of-accounts detail is preset to the fixed customer/supplier credit code, and the filial
' detail is preset to the current filial. Exibir_Tela_Fora_Menu hides the window-state buttons and
' animates the screen into a container while disabling another one. The control given to the
' constructor gets focus back when the screen hides, either after printing or on Escape once
' losing unsaved changes is confirmed.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input


Public Class Tela_Lanc_Credito_Orcamento_Tela_Saida
    Inherits DockedScreen

    Sub New(ByVal Retorno_Foco As Control)
        MyBase.New(False)

        _Retorno_Foco = Retorno_Foco

        _Exibir_Fora_Menu = True

        Titulo = "Lançamento de Crédito do Cliente com a Empresa"

        Me.B_Imprimir.Visibility = Visibility.Collapsed
        Me.B_Buscar.Visibility = Visibility.Collapsed
        Me.B_Novo.Visibility = Visibility.Collapsed

        DataGrid_Resultados.Visibility = Visibility.Collapsed
        Ajuda_Resultados.Visibility = Visibility.Collapsed

        Separador_Resultados.Visibility = Visibility.Collapsed

        Grid_Margem_Botoes.Visibility = Visibility.Collapsed
        ToggleButton_Busca.Visibility = Visibility.Collapsed

        Filial.IsEnabled = False
        Cliente_Fornecedor_Codigo.IsEnabled = False
        Data_Info.IsEnabled = False
        Acao_Combo.IsEnabled = False

        Padding = New Thickness(5)

        Controlador.Detalhe_Plano_Contas3.Valor_Chave = Enumerador.Financeiro.Plano_Contas3_Fixos.Credito_Cli_For.Ler_Codigo

        ' Searches on the filial detail are switched off only while its saved value, key and
        ' displayed name are filled from the current filial, and switched back on right after.
        Controlador.Detalhe_Filial.Desabilita_Buscas = True

        Controlador.Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem
        Controlador.Detalhe_Filial.Valor_Chave = CInt(Ambiente.Filial_Atual.Instancia.Codigo)
        Controlador.Detalhe_Filial.Valor_Detalhe = Ambiente.Filial_Atual.Instancia.Nome

        Controlador.Detalhe_Filial.Desabilita_Buscas = False

    End Sub

    ''' <summary>
    ''' Both hide paths call Focus on this control inside their callbacks, so a Nothing passed to
    ''' the constructor would raise a NullReferenceException when the screen closes.
    ''' </summary>
    Private _Retorno_Foco As Control

#Region " Exibir Tela Fora do Menu "

    Public Sub Exibir_Tela_Fora_Menu(Container As Grid, Container_Desabilitar As Grid)

        With Botoes_Controle_Tela

            .Mostra_Acoplar_Desacoplar = False
            .Mostra_Maximizar_Restaurar = False
            .Mostra_Minimizar = False


        End With

        Modulo_Animacoes.Exibir_Tela(Me, Container, Container_Desabilitar, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

#End Region

#Region " Eventos "

    ''' <summary>
    ''' Finishing a print is treated as the end of the entry. The screen hides with the same
    ''' animation arguments as the Escape path.
    ''' </summary>
    Private Sub Tela_Lanc_Credito_Ordem_Servico_Apos_Imprimir() Handles Me.Apos_Imprimir


        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() _Retorno_Foco.Focus(), False, Nothing)

    End Sub

    Private Sub Tela_Lanc_Credito_Ordem_Servico_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' A Static local in an instance method persists per instance, so Adic_Ret_Valor takes
        ' focus only on the first Loaded event and not on later ones.
        Static _Carregar_Uma_Vez_Loaded As Boolean = False

        If _Carregar_Uma_Vez_Loaded = True Then
            Exit Sub
        Else
            _Carregar_Uma_Vez_Loaded = True
        End If

        Adic_Ret_Valor.Focus()

    End Sub

    Private Sub Tela_Lanc_Credito_Ordem_Servico_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown

        Select Case e.Key

            ' These keys are marked handled during the tunnelling preview, so the KeyDown handlers
            ' beneath never act on them on this screen.
            Case Key.F5, Key.F11, Key.F3

                e.Handled = True

            Case Key.Escape

                ' Escape is consumed only while Tela_Em_Si is enabled; otherwise it passes
                ' through. The screen closes only if Confirma_Cancelar_Alteracoes returns True.
                If Tela_Em_Si.IsEnabled Then

                    e.Handled = True

                    If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then

                        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() _Retorno_Foco.Focus(), False, Nothing)

                    End If

                End If

        End Select

    End Sub

#End Region

End Class

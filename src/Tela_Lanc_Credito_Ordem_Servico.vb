' Sets up a docked screen for entering a customer's credit with the company, shown over other
' content instead of from the menu. The constructor hides the search, print, new and results
' parts, locks the branch, customer, date and action fields, and presets the controller's account
' and current branch. The owner then calls Exibir_Tela_Fora_Menu to animate it in. Escape, or the
' Apos_Imprimir event, animates it out and gives focus back to the control passed to the
' constructor.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Ambiente
Imports S9_Recursos
Imports S9_Funcoes
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports System.ComponentModel
Imports S9_Excecao


Public Class Tela_Lanc_Credito_Ordem_Servico
    Inherits DockedScreen
#Region "Variaveis Locais"
    ''' <summary>
    ''' Control refocused when the screen hides; both close paths call Focus on it, so it must not
    ''' be Nothing.
    ''' </summary>
    Dim _Retorno_Foco As Control
#End Region

#Region "Eventos"
    Public Sub New(ByVal Retorno_Foco As Control)

        ' Esta chamada é exigida pelo Windows Form Designer.
        Call MyBase.New(False)

        ' Adicione quaisquer inicializações após a chamada InitializeComponent().
        Me._Retorno_Foco = Retorno_Foco
        Me._Exibir_Fora_Menu = True

        Me.Titulo = "Lançamento de Crédito do Cliente com a Empresa"

        Me.B_Imprimir.Visibility = Windows.Visibility.Collapsed
        Me.B_Buscar.Visibility = Windows.Visibility.Collapsed
        Me.B_Novo.Visibility = Windows.Visibility.Collapsed
        Me.DataGrid_Resultados.Visibility = Windows.Visibility.Collapsed
        Me.Ajuda_Resultados.Visibility = Windows.Visibility.Collapsed
        Me.Separador_Resultados.Visibility = Windows.Visibility.Collapsed
        Me.Grid_Margem_Botoes.Visibility = Windows.Visibility.Collapsed

        Me.ToggleButton_Busca.Visibility = Windows.Visibility.Collapsed

        Me.Filial.IsEnabled = False
        Me.Cliente_Fornecedor_Codigo.IsEnabled = False
        Me.Data_Info.IsEnabled = False
        Me.Acao_Combo.IsEnabled = False

        'para nao apresentar a family do menu
        Me.Padding = New System.Windows.Thickness(5)

        ' The level-3 account is preset to the fixed customer-credit code, so it is not chosen on
        ' screen.
        Me.Controlador.Detalhe_Plano_Contas3.Valor_Chave = Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Plano_Contas3_Fixos.Credito_de_Clientes_com_Empresa)
        ' Searches are off while the branch order, code and name are copied from the current
        ' branch, and are turned back on once all three are set.
        Me.Controlador.Detalhe_Filial.Desabilita_Buscas = True
        Me.Controlador.Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem
        Me.Controlador.Detalhe_Filial.Valor_Chave = CInt(Ambiente.Filial_Atual.Instancia.Codigo)
        Me.Controlador.Detalhe_Filial.Valor_Detalhe = Ambiente.Filial_Atual.Instancia.Nome
        Me.Controlador.Detalhe_Filial.Desabilita_Buscas = False

    End Sub

    ''' <summary>
    ''' Call after construction: the dock, maximize and minimize buttons are hidden before the
    ''' screen is animated into Container.
    ''' </summary>
    Public Sub Exibir_Tela_Fora_Menu(Container As Grid, Container_Desabilitar As Grid)

        With Me.Botoes_Controle_Tela
            .Mostra_Acoplar_Desacoplar = False
            .Mostra_Maximizar_Restaurar = False
            .Mostra_Minimizar = False
        End With

        Modulo_Animacoes.Exibir_Tela(Me, Container, Container_Desabilitar, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub Tela_Lanc_Credito_Ordem_Servico_Apos_Imprimir() Handles Me.Apos_Imprimir

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Me._Retorno_Foco.Focus(), False, Nothing)

    End Sub

    Private Sub Tela_Lanc_Credito_Ordem_Servico_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local lives per instance, so focus moves to Adic_Ret_Valor only on the first
        ' Loaded, not on later reloads.
        Static processado As Boolean = False
        If processado Then Exit Sub
        processado = True


        Me.Adic_Ret_Valor.Focus()


    End Sub

    Private Sub Tela_Lanc_Credito_Ordem_Servico_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown

        Select Case e.Key
            ' Handled in the preview stage, before child controls see them, so these shortcuts do
            ' nothing on this screen.
            Case Key.F3, Key.F5, Key.F11
                e.Handled = True
            Case Key.Escape
                ' Escape only acts while the screen body is enabled, and with unsaved changes it
                ' hides the screen only after the user confirms.
                If Me.Tela_Em_Si.IsEnabled = True Then
                    e.Handled = True
                    If Me._DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
                        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Me._Retorno_Foco.Focus(), False, Nothing)
                    End If
                End If
        End Select

    End Sub

#End Region

End Class

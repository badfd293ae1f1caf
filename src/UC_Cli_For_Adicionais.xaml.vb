' Additional-data panel of the client/supplier screen: it opens the client-class and branch
' lookups, the client-class registration, a PIS/COFINS help popup, and shows or hides tax-regime
' sections. Every handler goes through the parent screen Tela_Pai and its Controlador_Cli_For, so
' Tela_Pai must be set before any event fires. Pinned class and branch keys are kept across
' records by calling Guarda_Dados_Persistentes first and Retorna_Dados_Persistentes afterwards.
Imports S9_Utilitarios_Dados
Imports System.Data.Entity
Imports System.Windows.Markup
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Forms
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports System.Data.Entity.Validation
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Funcoes

Partial Public Class UC_Cli_For_Adicionais
    ''' <summary>
    ''' Keys saved for the pinned labels; they stay 0 until the first save, so restoring before any
    ''' save writes 0 into the details.
    ''' </summary>
    Dim Aux_Classe As Integer
    Dim Aux_Filial As Integer
    Private _Tela_Pai As Tela_Cli_For
    Public Property Tela_Pai As Tela_Cli_For
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Cli_For)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub Busca_Classe_Cliente_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Classe_Cliente.Clicou_Lupa

        ' The text already typed in the lookup box is passed as the starting search text.
        Tela_Pai.Controlador_Cli_For.Detalhe_Classe_Cli_For.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Classes de Clientes e Fornecedores - Busca", Busca_Filial, , Busca_Classe_Cliente.Text,,,, "",,, CType(New Thickness(200, 70, 200, 70), Thickness), Busca_Classe_Cliente)

    End Sub

    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Filial.Clicou_Lupa

        Tela_Pai.Controlador_Cli_For.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Inscricao_Municipal, , Busca_Filial.Text,,,, "", New String() {"Nome", "Código"},, CType(New Thickness(200, 70, 200, 70), Thickness), Busca_Filial)

    End Sub

    ''' <summary>
    ''' Only pinned fields are copied; an unpinned field keeps whatever key an earlier call stored.
    ''' </summary>
    Sub Guarda_Dados_Persistentes()

        If Label_Classe_Cliente.Pinado = True Then
            Aux_Classe = Tela_Pai.Controlador_Cli_For.Detalhe_Classe_Cli_For.Valor_Chave
        End If

        If Label_Filial_Cliente.Pinado = True Then
            Aux_Filial = Tela_Pai.Controlador_Cli_For.Detalhe_Filial.Valor_Chave
        End If

    End Sub

    ''' <summary>
    ''' Writes the saved keys back only for labels that are still pinned, so unpinning between the
    ''' two calls drops that value.
    ''' </summary>
    Sub Retorna_Dados_Persistentes()

        If Label_Classe_Cliente.Pinado = True Then
            Tela_Pai.Controlador_Cli_For.Detalhe_Classe_Cli_For.Valor_Chave = Aux_Classe
        End If

        If Label_Filial_Cliente.Pinado = True Then
            Tela_Pai.Controlador_Cli_For.Detalhe_Filial.Valor_Chave = Aux_Filial
        End If

    End Sub

    Private Sub B_Classe_Click(sender As Object, e As RoutedEventArgs) Handles B_Classe.Click
        ' In offline mode the registration screen is refused with a small modal dialog and nothing
        ' else runs.
        If Ambiente.Banco_Dados.Base_OffLine = True Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Não é permitido acessar essa tela no modo offline.", , , False, "", Tamanhos_Dialogo_Modal.Pequeno, , CType(B_Classe, UIElement))
            Exit Sub
        End If

        Tela_Pai.Controlador_Cli_For.Detalhe_Classe_Cli_For.Cadastro_Basico(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, New UC_Cadastro_Basico_Inativo, "Classe de Clientes e Fornecedores",
                                                                            Busca_Classe_Cliente, 25)
    End Sub

    Dim cyp As Ajuda_Pis_Cofins_Tela

    Private Sub B_Ajuda_Pis_Cofins_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Pis_Cofins.MouseUp

        ' A new popup is built only when none exists or the last one is closed; clicks while one
        ' is open are ignored, so no duplicate popups appear.
        If cyp Is Nothing Then
        Else
            If cyp.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Else
                Exit Sub
            End If
        End If

        cyp = New Ajuda_Pis_Cofins_Tela

        cyp.Mostrar(Me, B_Ajuda_Pis_Cofins)
    End Sub

    Private Sub Reg_Tributario_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Reg_Tributario.SelectionChanged
        ' The regime is read from the bound row, not from the combo item, so the binding must
        ' already have updated Linha. The two checks are independent: Simples Nacional lowers the
        ' Simples section, and Não Optante lowers the normal-regime section.
        If Tela_Pai.Controlador_Cli_For.Linha.Regime_Tributario = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Regime_Tributario.Simples_Nacional_ME_EPP) Then
            Tela_Pai.Desce_Simples_Nac()
        Else
            Tela_Pai.Sobe_Simples_Nac()
        End If

        If Tela_Pai.Controlador_Cli_For.Linha.Regime_Tributario = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Regime_Tributario.Nao_Optante) Then
            Tela_Pai.Desce_Reg_Normal()
        Else
            Tela_Pai.Sobe_Reg_Normal()
        End If
    End Sub

End Class

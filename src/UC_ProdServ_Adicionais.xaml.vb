' Backs a product-screen panel that keeps chosen discount values across records, clears commission
' fields, checks supplier codes for duplicates and opens a barcode help popup.
' Guarda_Dados_Persistentes fills private fields that Retorna_Dados_Persistentes later writes into
' Tela_Pai.Controlador_Produtos.Linha, so the save call must come first. Tela_Pai must be set
' before any handler or restore runs. The six supplier-code boxes share _Avisado_Fornecedor, which
' limits the warning dialog to one per edit.
Imports S9_Classes
Imports System.Windows.Controls
Imports System.Windows
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes
Public Class ProdServAdicionaisView
    ''' <summary>
    ''' Filled only by Guarda_Dados_Persistentes; until then they stay Nothing and False.
    ''' </summary>
    Private _G_Desconto As String
    Private _G_Desc_Maximo As String
    Private _G_Desc_Maximo_chk As Boolean

    Public Property Tela_Pai As Tela_ProdServ

    ''' <summary>
    ''' Set once a duplicate-code dialog has been shown; any text change in the six supplier fields
    ''' clears it.
    ''' </summary>
    Dim _Avisado_Fornecedor As Boolean

    Public Sub Guarda_Dados_Persistentes()

        If Label_Desc.Pinado = True Then
            _G_Desconto = Desconto.Valor
        End If

        If Label_Desc_Max.Pinado = True Then
            _G_Desc_Maximo = Desconto_Maximo.Valor
            _G_Desc_Maximo_chk = Limita_Desconto.IsChecked
        End If

    End Sub

    Public Sub Retorna_Dados_Persistentes()

        ' Restore only writes when the value differs, so an unchanged row gets no needless
        ' property assignment.
        If Label_Desc.Pinado = True And Tela_Pai.Controlador_Produtos.Linha.Desconto <> _G_Desconto Then
            Tela_Pai.Controlador_Produtos.Linha.Desconto = _G_Desconto
        End If

        If Label_Desc_Max.Pinado = True And Tela_Pai.Controlador_Produtos.Linha.Desconto_Maximo <> _G_Desc_Maximo Then
            Tela_Pai.Controlador_Produtos.Linha.Desconto_Maximo = _G_Desc_Maximo
        End If

        ' The limit checkbox is tied to the same Label_Desc_Max.Pinado flag as the maximum
        ' discount, so both are kept or dropped together.
        If Label_Desc_Max.Pinado = True And Tela_Pai.Controlador_Produtos.Linha.Limita_Desconto <> _G_Desc_Maximo_chk Then
            Tela_Pai.Controlador_Produtos.Linha.Limita_Desconto = _G_Desc_Maximo_chk
        End If

    End Sub

    Private Sub Comissao_Sobrepoe_Tipo_Perc_Unchecked(sender As Object, e As RoutedEventArgs) Handles Comissao_Sobrepoe_Tipo_Perc.Unchecked

        ' The percent value is zeroed only when the row's calc type is not "P". For example, with
        ' type "V", unchecking this box sets Comissao_Perc to 0.
        If Tela_Pai.Controlador_Produtos.Linha.Comissao_Sobrepoe_Tipo_Calc <> "P" Then
            Comissao_Perc.Valor = 0
        End If

    End Sub

    Private Sub Comissao_Sobrepoe_Tipo_Valor_Unchecked(sender As Object, e As RoutedEventArgs) Handles Comissao_Sobrepoe_Tipo_Valor.Unchecked

        If Tela_Pai.Controlador_Produtos.Linha.Comissao_Sobrepoe_Tipo_Calc <> "V" Then
            Comissao_Valor.Valor = 0
        End If

    End Sub

    Private Sub Cod_Fornec1_LostFocus(sender As Object, e As RoutedEventArgs) Handles Cod_Fornec5.LostFocus, Cod_Fornec2.LostFocus, Cod_Fornec3.LostFocus, Cod_Fornec4.LostFocus, Cod_Fornec1.LostFocus

        Dim campo = DirectCast(sender, JaltaRioControls.JaltaRioTextBox)

        ' The code is normalised before the duplicate lookup, so the stored text and the checked
        ' text match. The Cod_Fornec6 handler skips this step.
        campo.Text = Funcoes_Util_Dados.Limpa_Codigo_Produto(campo.Text, False)
        Dim repetido = Tela_Pai.Controlador_Produtos.Busca_Codigo_Fornecedor_Repetido(campo.Text)
        campo.Mensagem_Atencao = ""

        ' An empty result means no other product uses this code, and the warning text was already
        ' cleared above.
        If repetido = "" Then Exit Sub

        Dim Msg = "O código digitado já está em uso pelo produto " & repetido & "."
        campo.Mensagem_Atencao = Msg

        ' The field's warning message is set on every check, but the dialog appears only once
        ' until the text is edited again.
        If _Avisado_Fornecedor Then Exit Sub

        _Avisado_Fornecedor = True
        Dim dialog = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, campo, False, "", True, False)

    End Sub

    Private Sub Cod_Fornec6_LostFocus(sender As Object, e As RoutedEventArgs) Handles Cod_Fornec6.LostFocus

        Dim campo = DirectCast(sender, JaltaRioControls.JaltaRioTextBox)

        Dim repetido = Tela_Pai.Controlador_Produtos.Busca_Codigo_Fornecedor_Repetido(campo.Text)
        campo.Mensagem_Atencao = ""

        If repetido = "" Then Exit Sub

        Dim Msg = "O código digitado já está em uso pelo produto " & repetido & "."
        campo.Mensagem_Atencao = Msg

        If _Avisado_Fornecedor Then Exit Sub

        _Avisado_Fornecedor = True
        Dim dialog = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, campo, False, "", True, False)

    End Sub

    Private Sub Cod_Fornec1_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Cod_Fornec5.TextChanged, Cod_Fornec6.TextChanged, Cod_Fornec2.TextChanged, Cod_Fornec3.TextChanged, Cod_Fornec4.TextChanged, Cod_Fornec1.TextChanged
        _Avisado_Fornecedor = False
    End Sub

    Private _Popup_Ajuda_Cod_Barras As Ajuda_ProdServ_Adicionais_Cod_Barras
    Private Sub B_Ajuda_Cod_Barras_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Cod_Barras.MouseUp
        ' A new popup is created only when none exists or the last one is closed, so repeated
        ' clicks do not stack popups.
        If _Popup_Ajuda_Cod_Barras Is Nothing OrElse _Popup_Ajuda_Cod_Barras.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada Then
            _Popup_Ajuda_Cod_Barras = New Ajuda_ProdServ_Adicionais_Cod_Barras
            _Popup_Ajuda_Cod_Barras.Mostrar(Me, B_Ajuda_Cod_Barras, Nothing)
        End If
    End Sub

End Class

' Reduces the product/service screen. On load, two entries are removed from the right-click menu,
' and many tabs, panels and configuration sections are collapsed by replacing their Visibility
' binding. Saving is also blocked while the fractional price or fractional quantity is set to 4
' decimal places, which is checked before the base validation runs.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls

Imports S9_Ambiente
Imports S9_Funcoes

Public Class Tela_ProdServ_Fiscal
    Inherits Tela_ProdServ

#Region "Construtores"

    ''' <summary>
    ''' Handled on Loaded so the child user controls and Tela_Configuracao exist before they are
    ''' reached through these members.
    ''' </summary>
    Private Sub Tela_ProdServ_Fiscal_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Retira as opções de Documentos e Copiar Cadastro do meu menu com o click do botão direito do mouse
        CType(Me.MenuItem_Opcoes_Clientes, ItemsControl).Items.Remove(Me.Menu_Documentos)
        ' MenuItem_Opcoes_Clientes is cast to ItemsControl so its Items collection can be edited
        ' directly.
        CType(Me.MenuItem_Opcoes_Clientes, ItemsControl).Items.Remove(Me.Menu_Copiar_Cadastro)

        ' Não exibe os seguintes campos
        Me.Tornar_Collapsed(Me.Aba_Fornecedores)
        Me.Tornar_Collapsed(Me.Aba_Promocional)
        Me.Tornar_Collapsed(Me.Aba_Fracionamento)
        Me.Tornar_Collapsed(Me.Aba_Fotos)
        Me.Tornar_Collapsed(Me.Aba_Estoque)
        Me.Tornar_Collapsed(Me.Aba_Calc_Preco)
        Me.Tornar_Collapsed(Me.Aba_Industria)
        Me.Tornar_Collapsed(Me.Aba_Web)
        Me.Tornar_Collapsed(Me.Aba_Faixa_Qtde)
        Me.Tornar_Collapsed(Me.Aba_Similares)
        Me.Tornar_Collapsed(Me.UC_Cadastrais.Texto_Saidas_Grid)
        Me.Tornar_Collapsed(Me.UC_Cadastrais.Home_Page_Grid)
        Me.Tornar_Collapsed(Me.UC_Cadastrais.Nao_Imprimir_Etiqueta)
        Me.Tornar_Collapsed(Me.UC_Cadastrais.Bloqueado_Venda_Panel)
        Me.Tornar_Collapsed(Me.UC_Cadastrais.Bloqueado_Movimento_Panel)
        Me.Tornar_Collapsed(Me.UC_Cadastrais.Nao_Incluir_Tabela)
        Me.Tornar_Collapsed(Me.UC_Cadastrais.Grid_Pesquisa_1_Pesquisa_2)
        Me.Tornar_Collapsed(Me.UC_Cadastrais.Label_Pesquisa3)
        Me.Tornar_Collapsed(Me.UC_Cadastrais.Pesquisa3)
        Me.Tornar_Collapsed(Me.UC_Cadastrais.Pesquisa3_Nome)
        Me.Tornar_Collapsed(Me.UC_Cadastrais.B_Pesquisa3)
        Me.Tornar_Collapsed(Me.UC_Cadastrais.Grid_Grupo_Familia)
        Me.Tornar_Collapsed(Me.UC_Adicionais.Stack_Desconto_Maximo)
        Me.Tornar_Collapsed(Me.UC_Adicionais.Grid_Pesos)
        Me.Tornar_Collapsed(Me.UC_Adicionais.Grid_Comissao)
        Me.Tornar_Collapsed(Me.UC_Adicionais.Grid_Codigos_Adicionais)
        Me.Tornar_Collapsed(Me.UC_Impostos.Grid_NVE)
        Me.Tornar_Collapsed(Me.UC_Info_Fiscal.Grid_Medicamentos)
        Me.Tornar_Collapsed(Me.UC_Info_Fiscal.Grid_ANP)
        Me.Tornar_Collapsed(Me.UC_Info_Fiscal.Grid_FCI)
        Me.Tornar_Collapsed(Me.UC_Info_Fiscal.Grid_Cod_Nat_Rec)
        Me.Tornar_Collapsed(Me.UC_Info_Fiscal.Titulo_Mensagem_Nota)
        Me.Tornar_Collapsed(Me.UC_Info_Fiscal.Grid_Detalhe_Mensagem_Nota)
        ' Parts of the embedded configuration screen are collapsed here too, not just the product
        ' tabs.
        Me.Tornar_Collapsed(Me.Tela_Configuracao.Aba_Abas_Mostrar)
        Me.Tornar_Collapsed(Me.Tela_Configuracao.Aba_Campos_Mostrar)
        Me.Tornar_Collapsed(Me.Tela_Configuracao.Aba_Campos_Obrigatorios)
        Me.Tornar_Collapsed(Me.Tela_Configuracao.Aba_Extras)
        Me.Tornar_Collapsed(Me.Tela_Configuracao.Slider_Menu)
        Me.Tornar_Collapsed(Me.Tela_Configuracao.UC_Geral.Grid_Codigo_Produto)
        Me.Tornar_Collapsed(Me.Tela_Configuracao.UC_Geral.Grid_Padroes)
        Me.Tornar_Collapsed(Me.Tela_Configuracao.UC_Geral.Grid_Proximo_Codigo)

    End Sub

    ''' <summary>
    ''' Tornar_Collapsed drops the element's current Visibility binding, then sets Collapsed as a
    ''' local value.
    ''' </summary>
    Private Sub Tornar_Collapsed(ByVal Elemento As FrameworkElement)
        Elemento.SetBinding(UIElement.VisibilityProperty, DirectCast(Nothing, String))
        Elemento.Visibility = Visibility.Collapsed
    End Sub

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Impede a gravação do produto quando o preço ou a quantidade fracionada
    ''' estiverem configurados com 4 casas decimais.
    ''' </summary>
    Protected Overrides Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs)

        'Se o preço fracionado do produto possuir 4 casas decimais, não permite gravá-lo
        If Controlador_Produtos.Linha.Preco_Fracionado_Casas_Decimais = 4 Then

            ' The lambda passed to Dialogo.Exibir uses Slider_Menu to select the decimal-places
            ' combo in UC_Cadastrais, taking the user to the field that must change.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Não é possível configurar o preço desse produto com 4 casas decimais.",
                Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno,
                Nothing, Nothing, Sub() Me.Slider_Menu.Seleciona_UserControl(Me.UC_Cadastrais, UC_Cadastrais.Combo_Preco_Fracionado_Casas_Decimais),
                "", TextAlignment.Center, False, True, False)

            ' Flagging the error is not enough by itself: the saved indicator is hidden and
            ' B_Gravar is re-enabled, so the user can correct the value and try again.
            e.Ocorreu_Erro = True
            Me.B_Gravar.Ocultar_Gravado()
            Me.B_Gravar.IsEnabled = True

            ' Price is checked before quantity. If both are set to 4, only the price message
            ' appears, and the quantity check runs on the next attempt.
            Exit Sub
        End If

        'Se a quantidade fracionado do produto possuir 4 casas decimais, não permite gravá-lo
        If Controlador_Produtos.Linha.Qtde_Fracionada_Casas_Decimais = 4 Then

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "O Shop Control 9 Fiscal não permite o uso de quantidade fracionada com 4 casas decimais nos produtos.",
                Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno,
                Nothing, Nothing, Sub() Me.Slider_Menu.Seleciona_UserControl(Me.UC_Cadastrais, UC_Cadastrais.Combo_Quantidade_Fracionada_Casas_Decimais),
                "", TextAlignment.Center, False, True, False)

            e.Ocorreu_Erro = True
            Me.B_Gravar.Ocultar_Gravado()
            Me.B_Gravar.IsEnabled = True

            Exit Sub
        End If

        ' The base validation runs only when neither field is set to 4 decimal places.
        MyBase.B_Gravar_Valida_Gravacao(sender, e)
    End Sub

#End Region

End Class

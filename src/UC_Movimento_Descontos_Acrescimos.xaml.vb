' A WPF user control for typing a discount or a surcharge on a movement, split into product,
' service and overall totals, with the mode fixed by the constructor. The constructor copies the
' movement's current totals into Valores_Atuais and seeds Novos_Descontos_Acrescimos with the
' prices before discount or surcharge. In discount mode under the Lancar_Desconto_Na_Diferenca
' promotional rule, it also takes promotional items out of that base. On confirm, each entered
' percentage is checked against the limits held in _Controlador_Desconto_Acrescimo, then passed to
' Valida_Desconto_Lancado together with copies of the items. Only when every check passes is
' Calcula_Desconto_Acrescimo raised. F2, F3 and Esc mirror confirm,
' UC_Movimento_Descontos_Acrescimos_Adm and cancel.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Sync_Classes

Partial Public Class UC_Movimento_Descontos_Acrescimos

#Region "Propriedades"
    ''' <summary>
    ''' The four label properties pick their wording from _Tipo_Tela, and any value other than
    ''' Acrescimo yields the discount wording. Because DataContext is the control itself, XAML can
    ''' bind to them directly; the capitalised singular also builds the limit messages.
    ''' </summary>
    Public ReadOnly Property Texto_Tipo_Tela_Minusculo As String
        Get
            If _Tipo_Tela = Tipo_Tela.Acrescimo Then
                Return "acréscimo"
            Else
                Return "desconto"
            End If
        End Get
    End Property
    Public ReadOnly Property Texto_Tipo_Tela_Minusculo_Plural As String
        Get
            If _Tipo_Tela = Tipo_Tela.Acrescimo Then
                Return "acréscimos"
            Else
                Return "descontos"
            End If
        End Get
    End Property
    Public ReadOnly Property Texto_Tipo_Tela_Maiusculo As String
        Get
            If _Tipo_Tela = Tipo_Tela.Acrescimo Then
                Return "Acréscimo"
            Else
                Return "Desconto"
            End If
        End Get
    End Property
    Public ReadOnly Property Texto_Tipo_Tela_Maiusculo_Plural As String
        Get
            If _Tipo_Tela = Tipo_Tela.Acrescimo Then
                Return "Acréscimos"
            Else
                Return "Descontos"
            End If
        End Get
    End Property


    ''' <summary>
    ''' Filled once in the constructor from the movement line, after the promotional subtraction
    ''' when it applies, and not recomputed anywhere in this file.
    ''' </summary>
    Public Property Valores_Atuais As New Classe_Movimento_Desconto_Acrescimo_Valores_Atuais

    ''' <summary>
    ''' Holds the values being typed. It is created in the constructor with a flag that is True for
    ''' surcharge, and the same instance, not a copy, is sent with Calcula_Desconto_Acrescimo.
    ''' </summary>
    Private WithEvents _Novos_Descontos_Acrescimos As Classe_Novos_Descontos_Acrescimos_Movimento

    Public ReadOnly Property Novos_Descontos_Acrescimos As Classe_Novos_Descontos_Acrescimos_Movimento
        Get
            Return _Novos_Descontos_Acrescimos
        End Get
    End Property

    ''' <summary>
    ''' Its three Valor_Desconto_Liberado_* fields start as the constructor maxima, and
    ''' B_Confirmar_Click compares the entered percentages against them.
    ''' </summary>
    Public ReadOnly Property Controlador_Desconto_Acrescimo As Classe_Liberar_Limite_Desconto_Acrescimo_Movimento
        Get
            Return _Controlador_Desconto_Acrescimo
        End Get
    End Property
#End Region

#Region "Eventos"

    ''' <summary>
    ''' Raised only from B_Confirmar_Click, after none of the three limit checks and validations has
    ''' failed.
    ''' </summary>
    Public Event Calcula_Desconto_Acrescimo(Novo_Desconto_Acrescimo As Classe_Novos_Descontos_Acrescimos_Movimento)

#End Region

#Region "Variáveis"

    Public Enum Tipo_Tela
        Desconto
        Acrescimo
    End Enum

    Private _Tela_Pai As ITela_Movimento
    Private _Tipo_Tela As Tipo_Tela
    Private _Controlador_Desconto_Acrescimo As New Classe_Liberar_Limite_Desconto_Acrescimo_Movimento
    ''' <summary>
    ''' Text shown after "Limitação:" in the matching limit message; the product and service ones
    ''' are also handed to the F3 screen.
    ''' </summary>
    Private _Desconto_Acrescimo_Prod_Limitado_Por As String
    Private _Desconto_Acrescimo_Serv_Limitado_Por As String
    Private _Desconto_Acrescimo_Geral_Limitado_Por As String
#End Region

    Public Sub New(Tela_Pai As ITela_Movimento,
                   Tipo_Tela As Tipo_Tela,
                   Linha As S9_Classe_Dados.Movimento,
                   Desconto_Acrescimo_Maximo_Prod As Decimal,
                   Desconto_Acrescimo_Maximo_Serv As Decimal,
                   Desconto_Acrescimo_Maximo_Geral As Decimal,
                   Desconto_Acrescimo_Prod_Limitado_Por As String,
                   Desconto_Acrescimo_Serv_Limitado_Por As String,
                   Desconto_Acrescimo_Geral_Limitado_Por As String)
        InitializeComponent()

        _Tela_Pai = Tela_Pai
        _Tipo_Tela = Tipo_Tela
        _Novos_Descontos_Acrescimos = New Classe_Novos_Descontos_Acrescimos_Movimento(_Tipo_Tela = Tipo_Tela.Acrescimo)
        _Controlador_Desconto_Acrescimo.Valor_Desconto_Liberado_Prod = Desconto_Acrescimo_Maximo_Prod
        _Controlador_Desconto_Acrescimo.Valor_Desconto_Liberado_Serv = Desconto_Acrescimo_Maximo_Serv
        _Controlador_Desconto_Acrescimo.Valor_Desconto_Liberado_Geral = Desconto_Acrescimo_Maximo_Geral
        _Desconto_Acrescimo_Prod_Limitado_Por = Desconto_Acrescimo_Prod_Limitado_Por
        _Desconto_Acrescimo_Serv_Limitado_Por = Desconto_Acrescimo_Serv_Limitado_Por
        _Desconto_Acrescimo_Geral_Limitado_Por = Desconto_Acrescimo_Geral_Limitado_Por

        ' Copies either the surcharge or the discount totals into the mode-neutral
        ' Desconto_Acrescimo fields, so the rest of the control can ignore which mode it is in.
        If _Tipo_Tela = Tipo_Tela.Acrescimo Then
            Valores_Atuais.Desconto_Acrescimo_Total_Prod = Linha.Acrescimo_Total_Prod
            Valores_Atuais.Desconto_Acrescimo_Total_Prod_Percentual = Linha.Acrescimo_Total_Prod_Percentual
            Valores_Atuais.Desconto_Acrescimo_Total_Serv = Linha.Acrescimo_Total_Serv
            Valores_Atuais.Desconto_Acrescimo_Total_Serv_Percentual = Linha.Acrescimo_Total_Serv_Percentual
            Valores_Atuais.Desconto_Acrescimo_Total_Geral = Linha.Acrescimo_Total_Geral
            Valores_Atuais.Desconto_Acrescimo_Total_Geral_Percentual = Linha.Acrescimo_Total_Geral_Percentual
        Else
            Valores_Atuais.Desconto_Acrescimo_Total_Prod = Linha.Desconto_Total_Prod
            Valores_Atuais.Desconto_Acrescimo_Total_Prod_Percentual = Linha.Desconto_Total_Prod_Percentual
            Valores_Atuais.Desconto_Acrescimo_Total_Serv = Linha.Desconto_Total_Serv
            Valores_Atuais.Desconto_Acrescimo_Total_Serv_Percentual = Linha.Desconto_Total_Serv_Percentual
            Valores_Atuais.Desconto_Acrescimo_Total_Geral = Linha.Desconto_Total_Geral
            Valores_Atuais.Desconto_Acrescimo_Total_Geral_Percentual = Linha.Desconto_Total_Geral_Percentual
        End If

        ' The price totals are copied the same way in both modes.
        Valores_Atuais.Preco_Total_Prod_Com_Desc_Acr = Linha.Preco_Total_Prod
        Valores_Atuais.Preco_Total_Serv_Com_Desc_Acr = Linha.Preco_Total_Serv
        Valores_Atuais.Preco_Total_Geral_Com_Desc_Acr = Linha.Preco_Total_Com_Desconto_Somado
        Valores_Atuais.Preco_Total_Prod_Sem_Desc_Acr = Linha.Preco_Total_Prod_Sem_Desconto_Somado
        Valores_Atuais.Preco_Total_Serv_Sem_Desc_Acr = Linha.Preco_Total_Serv_Sem_Desconto_Somado
        Valores_Atuais.Preco_Total_Geral_Sem_Desc_Acr = Linha.Preco_Total_Sem_Desconto_Somado

        ' Only for discounts under the difference rule, items sold at a promotional price are
        ' taken out of every base. Example: product total before discount 500, promotional
        ' products 120, so the base becomes 380 and Preco_Total_Prod_Desconsiderado becomes 120.
        If _Tipo_Tela = Tipo_Tela.Desconto AndAlso Tela_Pai.Controlador_Movimento.Limite_Desconto_Preco_Promocional = Enumerador.Movimento.Desconto_Precos_Promocionais.Lancar_Desconto_Na_Diferenca Then
            Dim Itens_sem_Excluidos = Tela_Pai.Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos.OfType(Of Movimento_Item)

            ' Sums the totals of non-deleted promotional items, split by whether Tipo equals the
            ' service code, so any non-service type counts as product.
            Dim Itens_Com_Desconto_Prod = Aggregate I In Itens_sem_Excluidos
                                          Where I.Linha_Banco_Dados.Utilizou_Preco_Promocional
                                          Where I.Controlador_Prod_Serv.Linha.Tipo <> Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico)
                                          Into Sum(I.Linha_Banco_Dados.Preco_Total_Com_Desconto)

            Dim Itens_Com_Desconto_Serv = Aggregate I In Itens_sem_Excluidos
                                          Where I.Linha_Banco_Dados.Utilizou_Preco_Promocional
                                          Where I.Controlador_Prod_Serv.Linha.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico)
                                          Into Sum(I.Linha_Banco_Dados.Preco_Total_Com_Desconto)
            Valores_Atuais.Preco_Total_Prod_Com_Desc_Acr -= Itens_Com_Desconto_Prod
            Valores_Atuais.Preco_Total_Serv_Com_Desc_Acr -= Itens_Com_Desconto_Serv

            ' The overall totals lose both sums, which keeps them equal to product plus service.
            Valores_Atuais.Preco_Total_Geral_Com_Desc_Acr -= (Itens_Com_Desconto_Prod + Itens_Com_Desconto_Serv)
            Valores_Atuais.Preco_Total_Prod_Sem_Desc_Acr -= Itens_Com_Desconto_Prod
            Valores_Atuais.Preco_Total_Serv_Sem_Desc_Acr -= Itens_Com_Desconto_Serv
            Valores_Atuais.Preco_Total_Geral_Sem_Desc_Acr -= (Itens_Com_Desconto_Prod + Itens_Com_Desconto_Serv)

            Novos_Descontos_Acrescimos.Preco_Total_Geral_Desconsiderado = Itens_Com_Desconto_Prod + Itens_Com_Desconto_Serv
            Novos_Descontos_Acrescimos.Preco_Total_Prod_Desconsiderado = Itens_Com_Desconto_Prod
            Novos_Descontos_Acrescimos.Preco_Total_Serv_Desconsiderado = Itens_Com_Desconto_Serv
        Else
            ' Outside that rule, the column-4 elements of Grid_Novos_1 are dropped. ToArray takes
            ' a snapshot first, so removing children does not alter the collection being
            ' enumerated.
            For Each Elemento In (From U As UIElement In Grid_Novos_1.Children
                                  Where Grid.GetColumn(U) = 4).ToArray
                Grid_Novos_1.Children.Remove(Elemento)
            Next
        End If

        ' Runs after the possible subtraction, so the original prices and the starting new prices
        ' both equal the base the discount or surcharge applies to.
        Novos_Descontos_Acrescimos.Preco_Total_Geral_Original = Valores_Atuais.Preco_Total_Geral_Sem_Desc_Acr
        Novos_Descontos_Acrescimos.Preco_Total_Prod_Original = Valores_Atuais.Preco_Total_Prod_Sem_Desc_Acr
        Novos_Descontos_Acrescimos.Preco_Total_Serv_Original = Valores_Atuais.Preco_Total_Serv_Sem_Desc_Acr

        Novos_Descontos_Acrescimos.Novo_Preco_Total_Prod = Valores_Atuais.Preco_Total_Prod_Sem_Desc_Acr
        Novos_Descontos_Acrescimos.Novo_Preco_Total_Serv = Valores_Atuais.Preco_Total_Serv_Sem_Desc_Acr
        Novos_Descontos_Acrescimos.Novo_Preco_Total_Geral = Valores_Atuais.Preco_Total_Geral_Sem_Desc_Acr

        Me.DataContext = Me
    End Sub

#Region "Detecção do Teclado"

    ''' <summary>
    ''' Shortcuts are ignored while a Dialogo is found under this control, so they cannot act behind
    ''' an open message. Handled is set first and cleared only for other keys, which means F2, F3
    ''' and Esc are consumed even when their button is disabled.
    ''' </summary>
    Private Sub UC_Movimento_Descontos_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If Arvore_Visual.Localiza_Visual_Child(Of Dialogo)(Me) IsNot Nothing Then Exit Sub
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Confirmar.IsEnabled Then B_Confirmar_Click()
            Case Key.F3
                If Grid_Novos.IsEnabled Then
                    ' F3 works only while Grid_Novos is enabled. It hands this control, the
                    ' capitalised label and the product and service limit texts to the new screen,
                    ' which is shown inside Tela_Raiz_Descontos and Tela_Em_Si_Descontos.
                    Dim Tela As New UC_Movimento_Descontos_Acrescimos_Adm(Me,
                                                                          Texto_Tipo_Tela_Maiusculo,
                                                                          _Desconto_Acrescimo_Prod_Limitado_Por,
                                                                          _Desconto_Acrescimo_Serv_Limitado_Por)
                    Modulo_Animacoes.Exibir_Tela(Tela,
                                                 Tela_Raiz_Descontos,
                                                 Tela_Em_Si_Descontos,
                                                 True,
                                                 300,
                                                 0S, True, Nothing,,
                                                 True, B_Confirmar)
                End If
            Case Key.Escape
                If B_Cancelar.IsEnabled Then B_Cancelar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#Region "Inicialização"

    ''' <summary>
    ''' A Static local in an instance method is kept per instance, so this runs on the first Loaded
    ''' only. It fixes the current width as the minimum so the control never shrinks, then moves
    ''' focus to the next focusable element.
    ''' </summary>
    Private Sub UC_Movimento_Descontos_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Static Ja_Carregou_Antes As Boolean = False
        If Ja_Carregou_Antes Then Exit Sub
        Ja_Carregou_Antes = True

        Me.MinWidth = Me.ActualWidth

        Me.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
    End Sub

#End Region

#Region "Botões"

#Region "Confirmar"
    ''' <summary>
    ''' Has no parameters so the F2 shortcut can call it directly. Each non-deleted item is copied
    ''' into a fresh line from Instanciar_Linha with its quantity, unit price (as both original and
    ''' current), promotional flag, Tipo and Codigo, and these copies are what
    ''' Valida_Desconto_Lancado receives.
    ''' </summary>
    Private Sub B_Confirmar_Click() Handles B_Confirmar.Click
        Try
            Dim Novos_itens As New List(Of Movimento_Item)
            For Each It As Movimento_Item In _Tela_Pai.Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos
                Dim Novo_Linha_Item = _Tela_Pai.Controlador_Movimento.Controlador_Itens.Instanciar_Linha
                Novo_Linha_Item.Quantidade = It.Quantidade
                Novo_Linha_Item.Preco_Unitario_Original = It.Preco_Unitario
                Novo_Linha_Item.Preco_Unitario = It.Preco_Unitario
                Novo_Linha_Item.Linha_Banco_Dados.Utilizou_Preco_Promocional = It.Linha_Banco_Dados.Utilizou_Preco_Promocional
                Novo_Linha_Item.Linha_Banco_Dados.Tipo = It.Linha_Banco_Dados.Tipo
                Novo_Linha_Item.Linha_Banco_Dados.Codigo = It.Linha_Banco_Dados.Codigo
                Novos_itens.Add(Novo_Linha_Item)
            Next

            Dim Msg As String = ""

            ' Checks run in the order product, service, overall. The first percentage above its
            ' limit sets Mensagem_Erro on its field, shows a dialog and stops. The comparison is
            ' strict, so a limit of 10 rejects 12 but accepts 10. A zero percentage skips both the
            ' limit check and the validation.
            If Novos_Descontos_Acrescimos.Novo_Desc_Acr_Percentual_Prod <> 0 AndAlso Novos_Descontos_Acrescimos.Novo_Desc_Acr_Percentual_Prod > _Controlador_Desconto_Acrescimo.Valor_Desconto_Liberado_Prod Then
                Msg = Texto_Tipo_Tela_Maiusculo & " informado para produtos superior ao máximo permitido, que é de " &
                                        _Controlador_Desconto_Acrescimo.Valor_Desconto_Liberado_Prod & "%." & vbNewLine &
                                        "Limitação: " & _Desconto_Acrescimo_Prod_Limitado_Por & "."
                Novos_Produtos.Mensagem_Erro = Msg

                Dialogo.Exibir(Tela_Raiz_Descontos, Tela_Em_Si_Descontos, "Atenção", Msg, , , , , , , Novos_Produtos)
                Exit Sub
            ElseIf Novos_Descontos_Acrescimos.Novo_Desc_Acr_Percentual_Prod <> 0 Then
                ' Any exception thrown here lands in the Catch blocks below. Because product
                ' validation runs before the service limit check, a later failure still stops the
                ' confirm.
                _Tela_Pai.Controlador_Movimento.Controlador_Itens.Valida_Desconto_Lancado(Tipo_Item_Desconto_Acrescimo.Produto, Novos_Descontos_Acrescimos.Novo_Desc_Acr_Valor_Prod, Novos_Descontos_Acrescimos.Novo_Desc_Acr_Percentual_Prod, Novos_itens)
            End If

            If Novos_Descontos_Acrescimos.Novo_Desc_Acr_Percentual_Serv <> 0 AndAlso Novos_Descontos_Acrescimos.Novo_Desc_Acr_Percentual_Serv > _Controlador_Desconto_Acrescimo.Valor_Desconto_Liberado_Serv Then
                Msg = Texto_Tipo_Tela_Maiusculo & " informado para serviços superior ao máximo permitido, que é de " &
                                        _Controlador_Desconto_Acrescimo.Valor_Desconto_Liberado_Serv & "%." & vbNewLine &
                                        "Limitação: " & _Desconto_Acrescimo_Serv_Limitado_Por & "."
                Novos_Servicos.Mensagem_Erro = Msg

                Dialogo.Exibir(Tela_Raiz_Descontos, Tela_Em_Si_Descontos, "Atenção", Msg, , , , , , , Novos_Servicos)
                Exit Sub
            ElseIf Novos_Descontos_Acrescimos.Novo_Desc_Acr_Percentual_Serv <> 0 Then
                _Tela_Pai.Controlador_Movimento.Controlador_Itens.Valida_Desconto_Lancado(Tipo_Item_Desconto_Acrescimo.Servico, Novos_Descontos_Acrescimos.Novo_Desc_Acr_Valor_Serv, Novos_Descontos_Acrescimos.Novo_Desc_Acr_Percentual_Serv, Novos_itens)
            End If

            If Novos_Descontos_Acrescimos.Novo_Desc_Acr_Percentual_Geral <> 0 AndAlso Novos_Descontos_Acrescimos.Novo_Desc_Acr_Percentual_Geral > _Controlador_Desconto_Acrescimo.Valor_Desconto_Liberado_Geral Then
                Msg = Texto_Tipo_Tela_Maiusculo & " informado para geral superior ao máximo permitido, que é de " &
                                        _Controlador_Desconto_Acrescimo.Valor_Desconto_Liberado_Geral & "%." & vbNewLine &
                                        "Limitação: " & _Desconto_Acrescimo_Geral_Limitado_Por & "."
                Novos_Geral.Mensagem_Erro = Msg

                Dialogo.Exibir(Tela_Raiz_Descontos, Tela_Em_Si_Descontos, "Atenção", Msg, , , , , , , Novos_Geral)
                Exit Sub
            ElseIf Novos_Descontos_Acrescimos.Novo_Desc_Acr_Percentual_Geral <> 0 Then
                _Tela_Pai.Controlador_Movimento.Controlador_Itens.Valida_Desconto_Lancado(Tipo_Item_Desconto_Acrescimo.Geral, Novos_Descontos_Acrescimos.Novo_Desc_Acr_Valor_Geral, Novos_Descontos_Acrescimos.Novo_Desc_Acr_Percentual_Geral, Novos_itens)
            End If

            ' The parent receives the entered values through this event; this control applies
            ' nothing itself.
            RaiseEvent Calcula_Desconto_Acrescimo(Novos_Descontos_Acrescimos)

        Catch ex As Excecoes.Validacao.Campo_Incorreto
            ' Maps Nome_Campo to the input field handed to the dialog. Any other name keeps
            ' B_Confirmar.
            Dim O As Control = B_Confirmar
            Select Case ex.Nome_Campo
                Case "Desconto Incorreto Produto"
                    O = Novos_Produtos
                Case "Desconto Incorreto Serviço"
                    O = Novos_Servicos
                Case "Desconto Incorreto Geral"
                    O = Novos_Geral
            End Select

            Dialogo.Exibir(Tela_Raiz_Descontos, Tela_Em_Si_Descontos, "Atenção", ex.Message, , , , , , , O)
        Catch ex As Exception
            ' Any other failure shows its message, with B_Confirmar handed to the dialog.
            Dialogo.Exibir(Tela_Raiz_Descontos, Tela_Em_Si_Descontos, "Atenção", ex.Message, , , , , , , B_Confirmar)
        End Try
    End Sub

#End Region

#Region "Cancelar"
    ''' <summary>
    ''' Hides the control with an animation, and the callback asks the parent to move focus on. No
    ''' values are sent back and Calcula_Desconto_Acrescimo is not raised.
    ''' </summary>
    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click

        Modulo_Animacoes.Ocultar_Tela(Me,
                                  300,
                                  0S, True, Sub() _Tela_Pai.Mover_Foco_Proximo())
    End Sub
#End Region

#End Region

#Region "Ajuda"
    ''' <summary>
    ''' The Static popup is kept per instance. A new one is created only when none exists or the
    ''' previous one is closing, so repeated clicks do not open duplicates.
    ''' </summary>
    Private Sub B_Ajuda_Total_Final_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Total_Final.MouseUp
        Static Controle As Tela_Ajuda_Desconto_Total_Final
        If Controle Is Nothing OrElse Controle.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechando Then
            Controle = New Tela_Ajuda_Desconto_Total_Final
            Controle.Mostrar(Me, B_Ajuda_Total_Final)
        End If

    End Sub
#End Region

End Class

' Runs a lots report screen whose controller, Controlador, is the data context and holds every
' filter the form edits. The lookup buttons chain the filters in order: each Selecionar call
' passes the control that comes next (Filial to Produto, then Fabricante through Pesquisa3, then
' btnImprimir). The product lookup instead builds a search screen on demand and resizes this
' screen to fit it. Its Terminou_Pesquisa event shrinks the screen back and copies the chosen
' product into Detalhe_Produto. Printing, by button or Ctrl+P, runs Pesquisar_Lotes, logs it, and
' turns validation exceptions into field error marks and a dialog.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Sync_Classes
Imports System.Windows.Forms
Imports JaltaRio_Funcoes
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports S9_Ambiente

Public Class Tela_Rel_Lotes
    Inherits JaltaRioTela_Acoplavel
    ''' <summary>
    ''' Shared by every handler here and set as DataContext on load, so the XAML bindings and the
    ''' code read and write the same filter values.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Lotes_Relatorio
    Dim Tempo As Decimal = 100

    ''' <summary>
    ''' Declared WithEvents so Terminou_Pesquisa stays attached after the field is replaced by a new
    ''' search screen on each product lookup click.
    ''' </summary>
    Dim WithEvents _Pesquisa_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)
    Dim _Buscando_Codigo As Boolean

#Region "Construtores..."

    ''' <summary>
    ''' Puts focus on Filial, binds the form to the controller, and fills the Filial filter with the
    ''' Ordem of the environment's current filial.
    ''' </summary>
    Private Sub Tela_Rel_Lotes_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.Text_Filial.Focus()
        Me.DataContext = Me.Controlador

        Me.Controlador.Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem
    End Sub

#End Region

#Region "Lupas..."
    ''' <summary>
    ''' Uses the field's current text as the starting search and passes Text_Produto as the next
    ''' control in the chain.
    ''' </summary>
    Private Sub Text_Filial_Clicou_Lupa(sender As System.Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        Me.Controlador.Detalhe_Filial.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Filiais - Busca", Me.Text_Produto, Nothing, Me.Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Me.Text_Filial,  , , 1)
    End Sub

    Private Sub Text_Fabricante_Clicou_Lupa(ByVal sender As System.Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Fabricante.Clicou_Lupa
        Me.Controlador.Detalhe_Fabricante.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Fabricantes - Busca", Me.Text_Classe, Nothing, Me.Text_Fabricante.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Me.Text_Fabricante,  , , 1)
    End Sub

    Private Sub Text_Classe_Clicou_Lupa(ByVal sender As System.Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Classe.Clicou_Lupa
        Me.Controlador.Detalhe_Classe.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Classes - Busca", Me.Text_Subclasse, Nothing, Me.Text_Classe.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Me.Text_Classe,  , , 1)
    End Sub

    Private Sub Text_Subclasse_Clicou_Lupa(ByVal sender As System.Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Subclasse.Clicou_Lupa
        Me.Controlador.Detalhe_SubClasse.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Subclasses - Busca", Me.Text_Grupo, Nothing, Me.Text_Subclasse.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Me.Text_Subclasse,  , , 1)
    End Sub

    Private Sub Text_Grupo_Clicou_Lupa(ByVal sender As System.Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Grupo.Clicou_Lupa
        Me.Controlador.Detalhe_Grupo.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Grupos - Busca", Me.Text_Familia, Nothing, Me.Text_Grupo.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Me.Text_Grupo,  , , 1)
    End Sub

    Private Sub Text_Familia_Clicou_Lupa(ByVal sender As System.Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Familia.Clicou_Lupa
        Me.Controlador.Detalhe_Familia.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Famílias - Busca", Me.Text_Pesquisa1, Nothing, Me.Text_Familia.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Me.Text_Familia,  , , 1)
    End Sub

    Private Sub Text_Pesquisa1_Clicou_Lupa(ByVal sender As System.Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
        ' The title comes from Controlador.Pesquisa1, so the caption follows that value;
        ' concatenating with "" turns a Nothing into an empty string rather than failing.
        Me.Controlador.Detalhe_Pesquisa1.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "" & Me.Controlador.Pesquisa1 & " - Busca", Me.Text_Pesquisa2, Nothing, Me.Text_Pesquisa1.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Me.Text_Pesquisa1,  , , 1)
    End Sub

    Private Sub Text_Pesquisa2_Clicou_Lupa(ByVal sender As System.Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
        Me.Controlador.Detalhe_Pesquisa2.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "" & Me.Controlador.Pesquisa2 & " - Busca", Me.Text_Pesquisa3, Nothing, Me.Text_Pesquisa2.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Me.Text_Pesquisa2,  , , 1)
    End Sub

    Private Sub Text_Pesquisa3_Clicou_Lupa(ByVal sender As System.Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
        ' Last lookup in the chain; it passes btnImprimir as the next control instead of another
        ' filter field.
        Me.Controlador.Detalhe_Pesquisa3.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "" & Me.Controlador.Pesquisa3 & " - Busca", Me.btnImprimir, Nothing, Me.Text_Pesquisa3.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Me.Text_Pesquisa3,  , , 1)
    End Sub

#End Region

    ''' <summary>
    ''' Opens the product search inside this screen. The screen is first resized to the search's
    ''' minimum size, and the search is shown only when the width animation completes.
    ''' </summary>
    Private Sub Text_Produto_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Produto.Clicou_Lupa

        ' A new search screen is built on every click, so no filter or result state carries over
        ' from an earlier search.
        Me._Pesquisa_Prod_Serv = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos - Busca",
                                                                                                                              New String() {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"},
                                                                                                                              "Estilo_Expander_Busca_Movimento",
                                                                                                                              "Estilo_Borda_Externa_Movimento",
                                                                                                                              "Nome",
                                                                                                                              New Tela_ProdServ_Busca_Filtro(),
                                                                                                                              Nothing,
                                                                                                                              Nothing,
                                                                                                                              False,
                                                                                                                              False,
                                                                                                                              New UC_ProdServ_Filtro_Texto_Adicional(),
                                                                                                                              "",
                                                                                                                              "Últimos Acessados",
                                                                                                                              Nothing,
                                                                                                                              True,
                                                                                                                              Nothing,
                                                                                                                              False,
                                                                                                                              1,
                                                                                                                              New Classe_ProdServ(False, False),
                                                                                                                              Nothing,
                                                                                                                              Nothing,
                                                                                                                              "",
                                                                                                                              Nothing)

        ' Sets Tipo_Lote to True and every other type flag to False before the search opens.
        With Me._Pesquisa_Prod_Serv.Controlador.Controlador_Filtro
            .Tipo_Edicao = False
            .Tipo_Grade = False
            .Tipo_Lote = True
            .Tipo_Normal = False
            .Tipo_Serie = False
            .Tipo_Servico = False
        End With

        ' Captured in locals before the animations start, so both completion callbacks use the
        ' same window and element.
        Dim Janela As Window = Me.Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        ' Height goes from the current actual height to Altura_Minima. Its callback fixes Height
        ' and, for a host window only, sets the window Width. The width callback sets the window
        ' Height, so the host window has both sizes only once both animations finish.
        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Me._Pesquisa_Prod_Serv.Altura_Minima), Nothing, 100, 0,
                                       Sub()
                                           Elemento.Height = Me._Pesquisa_Prod_Serv.Altura_Minima
                                           ' Only a JaltaRioJanela_Host window is resized along
                                           ' with the screen. Other windows keep their size.
                                           If TypeOf Janela Is JaltaRioJanela_Host Then
                                               Janela.Width = Me._Pesquisa_Prod_Serv.Largura_Minima
                                           End If
                                       End Sub, False)

        ' The search is opened only in this callback, after the width animation ends.
        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Me._Pesquisa_Prod_Serv.Largura_Minima), Nothing, 100, 0,
                                        Sub()
                                            ' Opacity is set to 0 before the search opens, then
                                            ' Exibir is called with the same 100 duration used for
                                            ' the resize.
                                            Me._Pesquisa_Prod_Serv.Opacity = 0

                                            ' Passes Dtp_Inicio, the current product text as the
                                            ' starting search, a 10/50 margin, and Text_Produto.
                                            Me._Pesquisa_Prod_Serv.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Dtp_Inicio, Me.Text_Produto.Text, New System.Windows.Thickness(10, 50, 10, 50), Me.Text_Produto, False, Me.Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)

                                            Me._Pesquisa_Prod_Serv.Exibir(100, 0, Nothing, True)

                                            Elemento.Width = Me._Pesquisa_Prod_Serv.Largura_Minima

                                            If TypeOf Janela Is JaltaRioJanela_Host Then
                                                Janela.Height = Me._Pesquisa_Prod_Serv.Altura_Minima
                                            End If
                                        End Sub, False)

    End Sub

    ''' <summary>
    ''' Runs when the product search closes. Size is restored first, then the selection is applied
    ''' unless the search was cancelled.
    ''' </summary>
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv_Busca) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa

        Dim Tempo As Decimal = 100
        Dim Janela_Atual As Window = Me.Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        ' Both restore animations start whether or not the search was cancelled, so the screen
        ' always returns to Tela_Raiz's minimum size.
        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), Nothing, Convert.ToInt32(Tempo), 0, Sub() Elemento.Height = Me.Tela_Raiz.MinHeight, True)
        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), Nothing, Convert.ToInt32(Tempo), 0, Sub() Elemento.Width = Me.Tela_Raiz.MinWidth, True)

        If Cancelado = False Then

            ' A finish that is not cancelled but has no selection leaves the product filter as it
            ' was.
            If Entidade_Selecionada Is Nothing Then Exit Sub
            ' The three values Ordem, Codigo and Nome are written between Desabilita_Buscas True
            ' and False, in that order.
            Me.Controlador.Detalhe_Produto.Desabilita_Buscas = True
            Me.Controlador.Detalhe_Produto.Valor_Salvar = Entidade_Selecionada.Ordem
            Me.Controlador.Detalhe_Produto.Valor_Chave = Entidade_Selecionada.Codigo
            Me.Controlador.Detalhe_Produto.Valor_Detalhe = Entidade_Selecionada.Nome
            Me.Controlador.Detalhe_Produto.Desabilita_Buscas = False
        End If

    End Sub

#Region "Geração..."


    ''' <summary>
    ''' Marks every key handled up front and clears the flag only for keys this screen does not use.
    ''' With Ctrl+P and the print button disabled, the key still stays handled. Escape always stays
    ''' handled, even when the control buttons are disabled.
    ''' </summary>
    Private Sub Tela_Rel_Lotes_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        ' A bit mask test, so Ctrl held with other modifiers such as Shift still counts as
        ' pressed.
        Dim Ctrl_Pressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P
                If Ctrl_Pressionado Then
                    If Me.btnImprimir.IsEnabled Then
                        Me.btnImprimir_Click()
                    End If
                Else
                    e.Handled = False

                End If

            Case Key.Escape
                If Me.Botoes_Controle_Tela.IsEnabled Then
                    Me.Botoes_Controle_Tela.Fechar()
                End If

            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Stops double clicks on the window control buttons in the preview phase, so they are not
    ''' routed any further.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Has no parameters, so the KeyDown handler can call it directly for Ctrl+P.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        ' Clears error marks left by the previous attempt before validating again.
        Funcoes.Limpa_Mensagens_Erro(Me)

        ' Default target passed to the dialog; the catches replace it with the field that failed
        ' when the field name is known.
        Dim Controle As Object = Me.btnImprimir

        Try
            ' Validation and report generation happen in the controller; the log entry below is
            ' written only if this returns without throwing.
            Controlador.Pesquisar_Lotes()


            Dim Msg As String = "Imprimiu relatório"
            ' Records the print under module Movimento and screen Lote_Relatorio, with 2 as the
            ' third argument.
            Util.Log.Log.Escrever(CInt(Util.Log.Enum.Modulo.Movimento), CInt(Util.Log.Enum.Telas.Lote_Relatorio), 2, Msg)

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Matches on the exception's field name string; a name not listed here leaves Controle
            ' on btnImprimir and marks no field.
            Select Case ex.Nome_Campo
                Case "Filial"
                    Controle = Me.Text_Filial
                    Me.Text_Filial.Mensagem_Erro = ex.Message
                Case "Data Inicial"
                    Controle = Me.Dtp_Inicio
                    Me.Dtp_Inicio.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Controle = Me.Dtp_Fim
                    Me.Dtp_Fim.Mensagem_Erro = ex.Message
            End Select

            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message,,, , , 1, , Controle)

        Catch ex As Excecoes.Validacao.Campo_Incorreto

            ' Only "Filial Acesso" is mapped, to the Filial field; other names get the dialog
            ' without a field mark.
            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    Controle = Me.Text_Filial
                    Me.Text_Filial.Mensagem_Erro = ex.Message
            End Select

            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message,,, , , 1, , Controle)

        Catch ex As Exception

            ' Any other failure is shown under the title "Erro", focused on btnImprimir, with no
            ' field marked.
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, , , , , 1, , Controle)

        End Try

    End Sub

#End Region

End Class

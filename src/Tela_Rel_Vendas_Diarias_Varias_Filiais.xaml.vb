Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Funcoes
Imports System.Linq
Imports S9_Utilitarios_Dados
Imports S9_Excecao
Imports S9_Ambiente
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' Interaction logic for Tela_Rel_Vendas_Diarias_Varias_Filiais.xaml
''' </summary>
Partial Public Class Tela_Rel_Vendas_Diarias_Varias_Filiais
    Inherits JaltaRioTela_Acoplavel


    Public WithEvents Controlador As New Classe_Vendas_Diarias_Varias_Filiais_Relatorio
    Private WithEvents _Dlg_Apagar_Filiais As Dialogo

    Private Tempo As Decimal = 100
    Private _Tela_Espera As New Espera_Circular

#Region " Inicialização "

    Public Sub New()
        MyBase.New()

        ' Esta chamada é necessária pelo Windows Form Designer.
        InitializeComponent()

        ' Every binding in the XAML resolves against the controller, so the branch list and both
        ' dates live there and not on this screen.
        Me.DataContext = Controlador

    End Sub

    'Ao carregar a tela, já coloca o foco no campo inicial
    Private Sub Tela_Rel_Ultima_Compra_Produtos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dtp_Inicial.Focus()
    End Sub

#End Region

#Region " Relacionamento com Filiais "

    Private Sub B_Adicionar_Filial_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Adicionar_Filial.Click

        Dim _Busca As Tela_Busca_Basicos(Of Filiais, Filiais)

        'Se ja estiver com 9 filiais, nao dar oportunidaded de escolher mais
        '--------------------------------------------------------------------
        If Controlador.Lista_Filiais.Count = 9 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "É possível adicionar apenas 9 filiais.",,,,, Tamanhos_Dialogo_Modal.Media,, B_Adicionar_Filial)
            Exit Sub
        End If

        _Busca = New Tela_Busca_Basicos(Of Filiais, Filiais)(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", _
                                                         B_Adicionar_Filial,,,, _
                                                             Function(F) F.Codigo > 0,,,,,, _
                                                         B_Adicionar_Filial, True)
        AddHandler _Busca.Selecionou_Entidade, AddressOf Buscou_Filial
    End Sub

    Private Sub B_Apagar_Filiais_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Apagar_Filiais.Click

        Dim F_Selecionadas As List(Of View_Funcionarios_Filiais_Permitido)
        Dim _Dialogo As Dialogo

        'Enviar somente uma mensagem se o usuário tentar apagar sem selecionar
        'nada das células
        '----------------------------------------------------------------------

        If Lista_Filiais.SelectedItems.Count = 0 Then
            _Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos uma filial para remover.",,,,, Tamanhos_Dialogo_Modal.Media,, B_Apagar_Filiais)
            Exit Sub
        End If

        'Pergunta para o usuário se quer mesmo apagar

        F_Selecionadas = New List(Of View_Funcionarios_Filiais_Permitido)
        ' The selection is copied now and handed to the dialog as its extra parameter, so the
        ' confirmation handler works from the branches that were selected when the question was
        ' asked.
        F_Selecionadas.AddRange(From I As Object In Lista_Filiais.SelectedItems Let J = DirectCast(I, View_Funcionarios_Filiais_Permitido) Select J)
        _Dlg_Apagar_Filiais = New Dialogo(Tela_Raiz, Tela_Em_Si, _
                        "Remover", _
                        "Deseja realmente remover a(s) filial(ais) selecionada(s) ?", _
                        {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, _
                        , "Não", _
                        Tamanhos_Dialogo_Modal.Media, _
                        F_Selecionadas, _
                        B_Apagar_Filiais)

    End Sub

    Private Sub _Dlg_Apagar_Permitidas_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dlg_Apagar_Filiais.Dialogo_Concluido

        'Se foi no botão não, não faça
        '------------------------------
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Dim _String As String = ""

        'Apaga todas as filiais selecionadas com foco na filial que esta no datagrid/listbox
        '-----------------------------------------------------------------------------------
        Dim Filiais_Selecionadas As List(Of View_Funcionarios_Filiais_Permitido) = e.Parametros_Adicionais

        ' Removal stops at the first error message. Branches earlier in the list stay removed.
        For _Codigo = 0 To Filiais_Selecionadas.Count - 1
            _String = Controlador.Remove_Filial(Filiais_Selecionadas(_Codigo).Codigo)

            If _String <> "" Then
                Dim _Dialogo As Dialogo
                _Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Erro", _String)
                Exit Sub
            End If
        Next

    End Sub

    Public Sub Buscou_Filial(Entidades_Selecionadas As List(Of Filiais))

        Dim _mensagem As String = ""
        Dim _Retorno As String = ""

        'Controla o foco ao retornar da busca
        B_Adicionar_Filial.Focus()

        ' Focus is already back on the add button when an empty selection returns.
        If Entidades_Selecionadas.Count = 0 Then Exit Sub

        For _Codigo = 0 To Entidades_Selecionadas.Count - 1

            ' When the limit is reached partway through a multi-selection, the branches added so
            ' far are kept and the rest are dropped.
            If Controlador.Lista_Filiais.Count = 9 Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "É possível adicionar apenas 9 filiais.",,,,, Tamanhos_Dialogo_Modal.Media,, B_Adicionar_Filial)
                Exit Sub
            End If

            _Retorno = Controlador.Adiciona_Filial(Entidades_Selecionadas(_Codigo).Codigo, _
                                                    Entidades_Selecionadas(_Codigo).Nome, _
                                                    Entidades_Selecionadas(_Codigo).Ordem)
            If _Retorno <> "" Then _mensagem = If(_mensagem = "", _Retorno, _mensagem & vbCrLf & _Retorno)

        Next

        If _mensagem <> "" Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", _mensagem,,,,, Tamanhos_Dialogo_Modal.Media,, B_Adicionar_Filial)
            Exit Sub
        End If

    End Sub

#End Region

    Private Sub Tela_Rel_Vendas_Diarias_Varias_Filiais_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Ctrl is read from the keyboard state, because the key event only carries P.
        Dim _CTRL_Pressionado As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Select Case e.Key

            Case Key.P 'Imprimir
                If _CTRL_Pressionado Then

                    'Se o botão ainda estiver habilitado, clique no botão.
                    'Se não estiver habilitado, o atalho deve ser desabilitado, ou
                    'causaria erro

                    If btnImprimir.IsEnabled Then
                        Call btnImprimir_Click()
                    End If
                Else : e.Handled = False

                    Exit Select
                End If
            Case Key.Escape
                If Botoes_Controle_Tela.IsEnabled Then
                    Botoes_Controle_Tela.Fechar()
                End If
            Case Else
                e.Handled = False
        End Select

    End Sub

    ''' <summary>
    ''' Handling the preview event stops double clicks from reaching the header or anything inside
    ''' it.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        e.Handled = True
    End Sub

    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        Dim _Controle As Object
        Dim _Log As String

        Exibir_Tela(_Tela_Espera, Tela_Raiz, Tela_Em_Si)
        'Todo relatório de ser exibido desabilitando os controles do form,
        'caso contrário, o usuário pode tirar o foco do relatório e clicar em outro
        'lugar, fechando a tela do relatorio
        'Para desabilitar deve desabilitar os controles no controle da classe do relatório
        'No entanto, para manter a interface, deve retornar o foco para o mesmo controle
        'que ja estava habilitado

        'A variável _Controle identifica qual controle está habilitado no
        'momento da chamada da pesquisa. Em seguida, ela é passada para o relatorio
        'no controlador, indicando qual controle deve receber o foco no momento que o
        'relatório for fechado

        Limpa_Mensagens_Erro(Me)

        ' This edition check runs on every print, including the Ctrl+P shortcut, before any search
        ' starts.
        If Not Ambiente.Seguranca.Habilita_Corporate_Plus Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Este relatório é exclusivo das versões Corporate Plus.",,,,, Tamanhos_Dialogo_Modal.Media,, btnImprimir)
            Exit Sub
        End If

        ' The print button gets focus back by default. Only a blank date field moves it to that
        ' field.
        _Controle = btnImprimir

        Try
            ' The report is not opened here. It is opened when the controller raises
            ' Terminou_Pesquisa, so the log line below is written whenever the search starts
            ' without throwing.
            Controlador.Pesquisar_Vendas()

            'Log do sistema, grava somente se der certo, aí pode emitir o relatório
            '----------------------------------------------------------------------
            _Log = "Imprimiu relatório"
            Call Log.Log.Escrever(Log.[Enum].Modulo.Vendas, Log.[Enum].Telas.Relatório_de_vendas_por_diferentes_filiais, Log.[Enum].Acao_INTERMEDIARIO.Imprimiu, _Log)

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            Ocultar_Tela(_Tela_Espera)

            ' The match is by field name text. Any other name marks no field and leaves focus on
            ' the print button.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    _Controle = Dtp_Inicial
                    Dtp_Inicial.Mensagem_Erro = ex.Message
                Case "Data Final"
                    _Controle = Dtp_Final
                    Dtp_Final.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message,,,,, Tamanhos_Dialogo_Modal.Media,, _Controle)

        Catch ex As Exception
            Ocultar_Tela(_Tela_Espera)
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro",
                                      ex.Message,,,,, Tamanhos_Dialogo_Modal.Media,, _Controle)
        End Try

    End Sub

    Private Sub Controlador_Pesquisa_Concluida() Handles Controlador.Terminou_Pesquisa
        ' This must be set before the report opens so focus returns to the print button when the
        ' report closes.
        Relatorio.Retorno_Foco = btnImprimir
        Controlador.Abrir_Relatorio()
        Ocultar_Tela(_Tela_Espera)
    End Sub

End Class

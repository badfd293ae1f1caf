Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Botao
Imports S9_Funcoes.Validacao
Imports S9_Funcoes.Excecao
Imports System.Windows.Input
Imports S9_Recursos.Recursos_Textos
Imports JaltaRio_Funcoes.Extensoes_String
Imports JaltaRioControls

Partial Public Class Tela_Liberacao_Por_Filial : Inherits JaltaRioTela_Acoplavel
#Region "Interface Publica"
    Public Property Resultado As Boolean

    Private _Controlador As Classe_Liberacao_Por_Filial
    Public Property Controlador As Classe_Liberacao_Por_Filial
        Get
            Return _Controlador
        End Get
        Private Set(value As Classe_Liberacao_Por_Filial)
            _Controlador = value
        End Set
    End Property

#End Region
#Region "Funções/Sub Privadas"
    Public Sub New(ByVal Controlador_Tela As Classe_Liberacao_Por_Filial)
        InitializeComponent()
        'Pega a classe controladora.
        Me.Controlador = Controlador_Tela
        'Seta a classe controladora
        Me.DataContext = Controlador
    End Sub
#End Region

    Private Sub Tela_Liberacao_Por_Filial_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        'Carrega somente na primeira vez
        Static _isLoaded As Boolean = False
        If _isLoaded Then
            Exit Sub
        End If
        _isLoaded = True
        Carregar_Tela()
    End Sub


    Private Async Sub Carregar_Tela()

    End Sub

    'Completa a segunda parte da liberação com zeros à esquerda
    Private Sub Liberacao2_LostFocus(sender As Object, e As RoutedEventArgs) Handles Liberacao2.LostFocus
        Liberacao2.Text = Liberacao2.Text.PadLeft(4, "0"c)
    End Sub

    Private Sub Liberacao2_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Liberacao2.TextChanged
        'Se não for número, coloca só as possíveis 
        If Not IsNumeric(Liberacao2.Text) Then
            Liberacao2.Text = Somente_Numeros(Liberacao2.Text)
        End If
        'Se atingiu o tamanho máximo já muda de textbox
        If Liberacao2.Text.Length = 4 Then
            Liberacao3.Focus()
        End If
    End Sub

    Private Sub Liberacao3_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Liberacao3.TextChanged
        'Se não for número, coloca só as possíveis 
        If Not IsNumeric(Liberacao3.Text) Then
            Liberacao3.Text = Somente_Numeros(Liberacao3.Text)
        End If
        'Se atingiu o tamanho máximo (SEIS CARACTERES) já muda de textbox
        If Somente_Numeros(Liberacao3.Text).Length = 6 Then
            Liberacao4.Focus()
        End If
    End Sub

    Private Sub Liberacao4_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Liberacao4.TextChanged

        'Se atingiu o tamanho máximo 
        If Liberacao4.Text.Length = 6 Then
            Data_Validade.Focus()
        End If
    End Sub


    Private Sub B_Ok_Click() Handles B_Ok.Click
        'Grava.. se fechar passa para cá
        Gravar()

    End Sub

    Private Sub Fechou_Ok()
        Resultado = True
        Fechar(False)
    End Sub

    Private Sub Fechar_Sem_Informar_Liberacao()
        Try
            'Verifica a consistência da liberação carregada
            Controlador.Validar_Consistencia(Controlador.Liberacao_Carregada)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O sistema não pôde verificar as licenças para a filial logada e será encerrado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing,
                           Sub()
                               Resultado = False
                               Fechar(False)
                           End Sub, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub Tela_Liberacao_Por_Filial_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        'Pega tecla de atalho
        e.Handled = False
        Dim tecla As Key = If(e.Key = Key.System, e.SystemKey, e.Key)
        Select Case tecla
            Case Key.F2
                e.Handled = True
                B_Ok_Click()
            Case Key.Escape
                e.Handled = True
                B_Sair_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Async Sub Gravar()
        '---ATENÇÃO, A PRIMEIRA LIBERAÇÃO NÃO É NECESSÁRIA PARA SEGUIR, PELO SIMPLES MOTIVO DE J ESTAR VALIDADA PELO SISTEMA (OU SEJA, NO MÁXIMO, TEREMOS UMA LIBERAÇÃO INVÁLIDA, SE FOR O CASO.. QUE NUNCA SERÁ CONSULTADA O RESULTADO .. SIMPLESMENTE NÃO PERMITIRÁ O SISTEMA USAR)
        If Liberacao2.Text = "" Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Coloque a 2° parte da liberação", {"Ok"}, {"left"},,,, Tamanhos_Dialogo_Modal.Grande)
        ElseIf Liberacao3.Text = "" Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Coloque a 3° parte da liberação", {"Ok"}, {"left"},,,, Tamanhos_Dialogo_Modal.Grande)
        ElseIf Liberacao4.Text = "" Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Coloque a 4° parte da liberação", {"Ok"}, {"left"},,,, Tamanhos_Dialogo_Modal.Grande)
        Else

            Dim Liberacao_Completa As String = (Liberacao1.Text & Liberacao2.Text & Liberacao3.Text.Replace("/", "") & Liberacao4.Text).ToUpper
            Controlador.Liberacao = Liberacao_Completa
            DataContext.Criar_BackUp()

            'Passando pela data de validade
            If DataContext.Validar_Controlador(DataContext.Controlador, Todas_As_Propriedades, {"Controlador"}) Then

                'Tem que ter uma liberação pelo menos para existir, então sempre vamos ter pelo menos uma licença para inserir 
                DataContext.Apagar_Lista(DataContext.Controlador.Limitacoes)
                DataContext.Inserir_Lista(DataContext.Controlador.Limitacoes)

                'Vamos ter que inserir a conta logando, que a loja já possui para que ela possa enxergar elas (para isso existe um rotina que está no conta logando, ele verifica se loja já possui liberação e recupera a lista de lojas na primeira vez, pegando somente as primeira nova liberação de cada uma... depois disso se tiver novas lojas, vai cadastrando conforme cada um liberando ela)
                Try
                    Gravar_Conta_Logando(Controlador.Controlador, Controlador.Limitacoes, AddressOf Fechou_Ok, AddressOf Fechar_Sem_Informar_Liberacao, Dialogo.Tocar)
                Catch ex As Exception
                    'Deixa ir, a gravação está no padrão
                End Try

            End If
        End If
    End Sub

    Private Sub B_Sair_Click() Handles B_Sair.Click
        Fechar(False)
    End Sub

End Class
Partial Public Class Ajuda_Credito_Cliente_Todas_Filiais : Inherits JaltaRioControls.JaltaRioPopup

End Class

Partial Public Class Ajuda_Nao_Mostrar_Ajuda_Senha : Inherits JaltaRioControls.JaltaRioPopup


End Class
Partial Public Class Ajuda_Pasta_Temporaria : Inherits JaltaRioControls.JaltaRioPopup


End Class
Partial Public Class Ajuda_Perguntar_Base_Iniciar : Inherits JaltaRioControls.JaltaRioPopup


End Class
Partial Public Class Ajuda_Somente_Filiais_Funcionario_Acesso : Inherits JaltaRioControls.JaltaRioPopup


End Class
Partial Public Class Ajuda_Versao_Minima_Config : Inherits JaltaRioControls.JaltaRioPopup


End Class

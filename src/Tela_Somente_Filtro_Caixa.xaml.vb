' Lets the user pick a cash register (Caixa) and then confirm or cancel, as a control nested
' inside a BankAccountIdentificationScreen. The choice is held in a Detalhes_Sub_Tabela of Caixas
' that is limited to registers of the current branch, and the lookup button on the Caixa field
' opens its search popup. Confirming raises Confirmou only after a register has been chosen;
' leaving raises Cancelou. Dialogs and the popup are hosted through the ancestor screen found by
' Tela_Pai, so the control must already be in that screen's visual tree when these handlers run.
Imports System.Windows
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Funcoes

Public Class Tela_Somente_Filtro_Caixa
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Eventos e Declaração"
    ''' <summary>
    ''' Neither event carries data, so a listener reads the chosen register from the public
    ''' Detalhe_Caixa.
    ''' </summary>
    Public Event Confirmou()
    Public Event Cancelou()

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
               Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Construtor"
    '----------------------------------------------------------------------------------------------------------------------
    'Construtor
    '----------------------------------------------------------------------------------------------------------------------
    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
    End Sub
#End Region

#Region "Propriedades para tela"

    '----------------------------------------------------------------------------------------------------------------------
    '                               F A C T O R Y     M E T H O D S
    '                      Leva a dados e é independente e nao disputa propriedades com nada
    '----------------------------------------------------------------------------------------------------------------------

#Region "Hierarquia para Leitura"

#Region "Tela_Pai (Hierarquia há Cima)"
    'Esta propriedade é uma factoy method que pode ser usada por qualquer um abaixo na hierarquia
    Public ReadOnly Property Tela_Pai As BankAccountIdentificationScreen
        Get
            ' Walks up the visual tree from this control on every read, with no caching, to reach
            ' the nearest BankAccountIdentificationScreen ancestor.
            Return JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of BankAccountIdentificationScreen)(Me, Nothing)
        End Get
    End Property
#End Region

#End Region


#End Region

#Region "Detalhes"
#Region "Detalhe Caixa"
    '----------------------------------------------------------------------------------------------------------------------
    'Declaração
    '----------------------------------------------------------------------------------------------------------------------    
    Private WithEvents _Detalhe_Caixa As New S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Caixas)(
                                                                            Ambiente.Banco_Dados.Conexao_Shop9,
                                                                            "Codigo", "Nome", "Ordem", 99999,
                                                                            Function(C) C.Codigo > 0 AndAlso C.Ordem_Filial = CType(Ambiente.Filial_Atual.Instancia, S9_Classe_Dados.Filiais).Ordem)
#Region "Propriedade"
    ''' <summary>
    ''' Exposes the field whose filter keeps only registers with Codigo above zero that belong to
    ''' the current branch. The lambda reads Ambiente.Filial_Atual each time it runs, and its CType
    ''' requires that instance to be a Filiais.
    ''' </summary>
    Public Property Detalhe_Caixa As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Caixas)
        Get
            Return _Detalhe_Caixa
        End Get
        Protected Set(value As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Caixas))
            _Detalhe_Caixa = value
            ' Raises the notification because the setter can swap in a whole new instance, which
            ' XAML bindings on Detalhe_Caixa would not otherwise see.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Detalhe_Caixa"))
        End Set
    End Property
#End Region
#End Region
#End Region

    '----------------------------------------------------------------------------------------------------
    'Eventos de Tela
    '----------------------------------------------------------------------------------------------------
    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        ' Cancelling skips all validation and leaves the current selection as it is.
        RaiseEvent Cancelou()
    End Sub

    ''' <summary>
    ''' Raises Confirmou only when Valor_Salvar is non-zero. Zero counts as no register chosen, for
    ''' example when nothing has been picked yet.
    ''' </summary>
    Private Sub B_Confirmar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click

        'Se nao informou a Caixa.
        If Detalhe_Caixa.Valor_Salvar = 0 Then

            'Diz o erro
            Dim Erro As String = "O campo 'Caixa' deve ser preenchido."

            'Erro
            Caixa.Mensagem_Erro = Erro
            ' The message is stored on the field and also shown in a dialog over the ancestor
            ' screen, with focus sent back to Caixa so the user can correct it.
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                                      Tela_Pai.Tela_Em_Si,
                                      "Atenção",
                                      Erro,
                                      Objeto_Foco:=Caixa)


            'Retorna
            Exit Sub

        End If

        'Confirmou
        RaiseEvent Confirmou()

    End Sub


    Public Sub Detalhe_Caixa_Selecionou() Handles Caixa.Clicou_Lupa

        ' Starts the search from the text already typed in Caixa and passes Caixa_Nome, Caixa as
        ' the return control, and fixed popup margins.
        Detalhe_Caixa.Selecionar(Tela_Pai.Tela_Raiz,
                                 Tela_Pai.Tela_Em_Si,
                                 "Caixas - Busca",
                                 Caixa_Nome,
                                 Nothing,
                                 Caixa.Text,
                                 Margem:=New Thickness(200, 70, 200, 70),
                                 Controle_Retorno:=Caixa)

    End Sub

    


End Class

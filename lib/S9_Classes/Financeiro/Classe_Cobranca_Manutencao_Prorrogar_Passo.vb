Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' Postponing the step of the accounts chosen: the new due date (Prorrogado_Para) with the history of why, kept in
''' Passo; its Cobrancas are the accounts chosen (Extensoes.Prorrogar_Data_Prevista_Cobrancas_Passo moves them).
''' </summary>
Public Class Classe_Cobranca_Manutencao_Prorrogar_Passo
    Inherits Classe_Cobranca_Manutencao_Passo_Basico

    ''' <summary>The postponement typed: history, new date, and the accounts it applies to.</summary>
    Public Class Passo_Prorrogado
        Inherits JaltaRio_Classe_Dados.BindableBase

        Private ReadOnly _Controlador As Classe_Cobranca_Manutencao
        Private _Historico As String = ""
        Private _Prorrogado_Para As Date?

        Public Sub New(Controlador As Classe_Cobranca_Manutencao)
            _Controlador = Controlador
        End Sub

        Public Property Historico As String
            Get
                Return _Historico
            End Get
            Set(value As String)
                SetProperty(_Historico, value)
            End Set
        End Property

        Public Property Prorrogado_Para As Date?
            Get
                Return _Prorrogado_Para
            End Get
            Set(value As Date?)
                SetProperty(_Prorrogado_Para, value)
            End Set
        End Property

        ''' <summary>The accounts (their open steps) chosen on the collection screen.</summary>
        Public ReadOnly Property Cobrancas As List(Of View_Financeiro_Cobranca_Passos)
            Get
                Return _Controlador.Contas_Selecionadas
            End Get
        End Property

        ''' <summary>History and date required, the date not before today.</summary>
        Public Sub Validar()
            If String.IsNullOrWhiteSpace(Historico) Then Throw New Campo_Obrigatorio_Branco("Histórico", "O campo 'Histórico' deve ser preenchido.")
            If Not Prorrogado_Para.HasValue Then Throw New Campo_Obrigatorio_Branco("Prorrogado Para", "O campo 'Prorrogado Para' deve ser preenchido.")
            If Prorrogado_Para.Value.Date < Date.Today Then Throw New Campo_Incorreto("Prorrogado Para", "A data da prorrogação não pode ser anterior a hoje.")
        End Sub
    End Class

    Public Sub New(Controlador As Classe_Cobranca_Manutencao)
        MyBase.New(Controlador)
        Passo = New Passo_Prorrogado(Controlador)
    End Sub

    Public ReadOnly Property Passo As Passo_Prorrogado

    Public Overrides Sub Limpar_Dados()
        MyBase.Limpar_Dados()
        Passo.Historico = ""
        Passo.Prorrogado_Para = Nothing
    End Sub

End Class

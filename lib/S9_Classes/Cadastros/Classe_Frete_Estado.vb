Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados

''' <summary>
''' The prices per state of the freight being edited (Frete.Frete_Estado): the state chosen on the
''' price tab (Estado_Selecionado, also Linha) and its weight ranges. Peso_Novo holds the range being
''' typed; Adiciona_Peso checks it and adds it to the state, Remove_Pesos takes ranges out.
''' </summary>
Public Class Classe_Frete_Estado
    Inherits BindableBase

    Private ReadOnly _Dono As Classe_Frete

    Public Sub New(Dono As Classe_Frete)
        _Dono = Dono
    End Sub

    Private _Estado_Selecionado As Frete_Estado

    ''' <summary>The state whose prices are shown.</summary>
    Public Property Estado_Selecionado As Frete_Estado
        Get
            Return _Estado_Selecionado
        End Get
        Set(value As Frete_Estado)
            If SetProperty(_Estado_Selecionado, value) Then
                Envia_Propriedade_Alterada("Linha")
                Novo_Peso()
            End If
        End Set
    End Property

    ''' <summary>The state whose prices are shown (the same as Estado_Selecionado).</summary>
    Public Property Linha As Frete_Estado
        Get
            Return Estado_Selecionado
        End Get
        Set(value As Frete_Estado)
            Estado_Selecionado = value
        End Set
    End Property

    Private _Peso_Novo As New Frete_Peso

    ''' <summary>The weight range being typed, added by Adiciona_Peso.</summary>
    Public Property Peso_Novo As Frete_Peso
        Get
            Return _Peso_Novo
        End Get
        Set(value As Frete_Peso)
            SetProperty(_Peso_Novo, value)
        End Set
    End Property

    ''' <summary>Starts the next range where the greatest one of the state ends.</summary>
    Private Sub Novo_Peso()
        Dim Inicio As Decimal = 0
        If _Estado_Selecionado IsNot Nothing AndAlso _Estado_Selecionado.Frete_Peso.Count > 0 Then Inicio = _Estado_Selecionado.Frete_Peso.Max(Function(P) P.Peso_Final)
        Peso_Novo = New Frete_Peso With {.Peso_Inicial = Inicio}
    End Sub

    ''' <summary>
    ''' Adds Peso_Novo to the ranges of the chosen state and starts the next one. Throws
    ''' Campo_Incorreto when no state is chosen, the final weight is zero or below the initial one, or
    ''' the range overlaps another of the state.
    ''' </summary>
    Public Sub Adiciona_Peso()
        If _Estado_Selecionado Is Nothing Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Estado", "Selecione o estado antes de adicionar o peso.")
        Valida_Peso(Peso_Novo, _Estado_Selecionado.Frete_Peso)
        _Estado_Selecionado.Frete_Peso.Add(Peso_Novo)
        Envia_Propriedade_Alterada("Estado_Selecionado")
        Novo_Peso()
    End Sub

    ''' <summary>Throws Campo_Incorreto when the range Peso does not fit among Existentes.</summary>
    Public Shared Sub Valida_Peso(Peso As Frete_Peso, Existentes As IEnumerable(Of Frete_Peso))
        If Peso.Peso_Final = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Peso Final", "O campo 'Peso Final' não pode ser igual a zero. Favor corrigir.")
        If Peso.Peso_Final < Peso.Peso_Inicial Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Peso Final", "O campo 'Peso Final' não pode ser inferior ao campo 'Peso Inicial'. Favor corrigir.")
        If Existentes.Any(Function(P) P.Peso_Inicial < Peso.Peso_Final AndAlso Peso.Peso_Inicial < P.Peso_Final) Then
            Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Peso Inicial", "A faixa de peso informada coincide com outra faixa deste estado.")
        End If
    End Sub

    ''' <summary>Takes the ranges out of the chosen state (those already stored are deleted when the freight is saved).</summary>
    Public Sub Remove_Pesos(Pesos As List(Of Frete_Peso))
        If _Estado_Selecionado Is Nothing Then Exit Sub
        For Each Peso In Pesos
            _Dono.Apagar_Linha_Filho(_Estado_Selecionado.Frete_Peso, Peso)
        Next
        Envia_Propriedade_Alterada("Estado_Selecionado")
        Novo_Peso()
    End Sub

End Class

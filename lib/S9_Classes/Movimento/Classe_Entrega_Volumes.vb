Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The volumes of a movement's delivery (table Movimento_Entrega_Volumes) with their seals
''' (Controlador_Lacres): listed by movement (Volumes_E_Lacres_Pesquisa_Concluida), one read with its
''' seals (Acha1), checked and written, or removed with its seals (Listas_Gravadas).
''' </summary>
Public Class Classe_Entrega_Volumes
    Inherits S9Classe_Dados(Of Movimento_Entrega_Volumes)

    Private _Ordem_Movimento As Integer
    Private ReadOnly _Controlador_Lacres As New Classe_Entrega_Lacres

    Public Event Volumes_E_Lacres_Pesquisa_Concluida()
    Public Event Listas_Gravadas()

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The seals of the volume being read or written.</summary>
    Public ReadOnly Property Controlador_Lacres As Classe_Entrega_Lacres
        Get
            Return _Controlador_Lacres
        End Get
    End Property

    ''' <summary>The volumes of the movement, as the volumes list shows them.</summary>
    Public ReadOnly Property Lista_Movimento_Entrega_Volumes As List(Of Movimento_Entrega_Volumes)
        Get
            If Lista Is Nothing Then Return New List(Of Movimento_Entrega_Volumes)
            Return Lista.Cast(Of Movimento_Entrega_Volumes)().ToList()
        End Get
    End Property

    ''' <summary>Lists the volumes of the movement (Volumes_E_Lacres_Pesquisa_Concluida tells the screen).</summary>
    Public Overloads Sub Pesquisar(Ordem_Movimento As Integer, Optional Sem_Evento As Boolean = False)
        _Ordem_Movimento = Ordem_Movimento
        Pesquisar()
        Envia_Propriedade_Alterada("Lista_Movimento_Entrega_Volumes")
        If Not Sem_Evento Then RaiseEvent Volumes_E_Lacres_Pesquisa_Concluida()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem_Movimento = _Ordem_Movimento
        Return Contexto_Pesquisa.Set(Of Movimento_Entrega_Volumes)().Where(Function(V) V.Ordem_Movimento = Ordem_Movimento).OrderBy(Function(V) V.Ordem)
    End Function

    ''' <summary>Reads the volume with its seals.</summary>
    Public Overrides Function Acha1(Ordem As Long, Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        ' A new volume read again by its key, 0 (the screen does so when its seals' screen closes), stays as typed.
        If Ordem = 0 AndAlso Linha_Nova Then Return False
        Dim Achou = MyBase.Acha1(Ordem, Incluir, Novo_Contexto)
        _Controlador_Lacres.Pesquisar(If(Achou, Linha.Ordem, 0))
        Return Achou
    End Function

    ''' <summary>A new volume of the movement, with no seals yet.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ordem_Movimento = _Ordem_Movimento
        _Controlador_Lacres.Pesquisar(0)
    End Sub

    ''' <summary>Writes the volume; a new one takes the seals given to it before it had its key (those of volume 0).</summary>
    Public Overrides Sub Gravar_Linha()
        Dim Nova = Linha_Nova
        MyBase.Gravar_Linha()
        If Not Nova Then Exit Sub
        Dim Ordem_Volume = Linha.Ordem
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            For Each Lacre In Contexto.Set(Of Movimento_Entrega_Volumes_Lacres)().Where(Function(L) L.Ordem_Movimento_Entrega_Volumes = 0).ToList()
                Lacre.Ordem_Movimento_Entrega_Volumes = Ordem_Volume
            Next
            Contexto.SaveChanges()
        End Using
        _Controlador_Lacres.Pesquisar(Ordem_Volume)
    End Sub

    ''' <summary>A volume needs its quantity, and its net weight cannot pass its gross weight.</summary>
    Public Sub Validar_Linha()
        Validar(Linha)
    End Sub

    Public Shared Sub Validar(Volume As Movimento_Entrega_Volumes)
        If Volume.Quantidade <= 0 Then Throw New Campo_Obrigatorio_Branco("Quantidade", "Informe a quantidade de volumes.")
        If Volume.Peso_Bruto < 0 OrElse Volume.Peso_Liquido < 0 Then Throw New Campo_Incorreto("Peso", "O peso não pode ser negativo.")
        If Volume.Peso_Bruto > 0 AndAlso Volume.Peso_Liquido > Volume.Peso_Bruto Then
            Throw New Campo_Incorreto("Peso", "O peso líquido não pode ser maior que o peso bruto.")
        End If
    End Sub

    ''' <summary>Removes the volume and its seals, and lists the movement's volumes again (Listas_Gravadas).</summary>
    Public Sub Remove_Volume(Volume As Movimento_Entrega_Volumes)
        If Volume Is Nothing Then Exit Sub
        Dim Ordem_Volume = Volume.Ordem
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Dim Lacres = Contexto.Set(Of Movimento_Entrega_Volumes_Lacres)()
            Lacres.RemoveRange(Lacres.Where(Function(L) L.Ordem_Movimento_Entrega_Volumes = Ordem_Volume).ToList())
            Dim Volumes = Contexto.Set(Of Movimento_Entrega_Volumes)()
            Volumes.RemoveRange(Volumes.Where(Function(V) V.Ordem = Ordem_Volume).ToList())
            Contexto.SaveChanges()
        End Using
        Pesquisar(_Ordem_Movimento, True)
        RaiseEvent Listas_Gravadas()
    End Sub

End Class

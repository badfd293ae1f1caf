Imports System.Collections.ObjectModel
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The internal messages between employees. A message (View_Mensagens) has one copy per employee
''' (View_Mensagens_Funcionarios): the sender's in the sent folder, each recipient's in his inbox; each copy keeps its
''' folder, read and marked states. The list (Lista) holds the messages of the user's copies in the folder Pasta_Atual.
''' </summary>
Public Class Classe_Mensagens
    Inherits S9Classe_Dados(Of View_Mensagens)

    ''' <summary>The folders every employee has; Ler_Nome gives the folder's name as stored in the copies.</summary>
    Public Enum Pastas_Basicas_Mensagem
        <Enumerador(1, "Meu E-mail")> Meu_E_mail = 1
        <Enumerador(2, "A enviar")> A_enviar = 2
        <Enumerador(3, "Enviadas")> Enviado = 3
        <Enumerador(4, "Rascunhos")> Rascunho = 4
        <Enumerador(4, "Rascunhos")> Rascunhos = 4
        <Enumerador(5, "Lixeira")> Lixeira = 5
    End Enum

    ''' <summary>How a message being written starts; the extra value is the title of the writing screen.</summary>
    Public Enum Tipo_Nova_Mensagem
        <Enumerador(1, "Nova", "Nova Mensagem")> Nova = 1
        <Enumerador(1, "Nova", "Nova Mensagem")> Nova_Mensagem = 1
        <Enumerador(2, "Responder", "Responder")> RESPOSTA = 2
        <Enumerador(2, "Responder", "Responder")> Reenvio = 2
        <Enumerador(3, "Responder a todos", "Responder a Todos")> RESPONDER_TODOS = 3
        <Enumerador(3, "Responder a todos", "Responder a Todos")> Reenvio_A_Todos = 3
        <Enumerador(4, "Encaminhar", "Encaminhar")> ENCAMINHAR = 4
    End Enum

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The folder listed (a basic folder's name or one of the employee's folders).</summary>
    Public Property Pasta_Atual As String = Ex_Enumeradores.Ler_Nome(Pastas_Basicas_Mensagem.Meu_E_mail)

    ''' <summary>The messages of Lista in the view the message grid shows (the screen moves its current row); made anew on each read, which the grid does when Lista changes.</summary>
    Public ReadOnly Property Lista_Mensagens As JaltaRioControls.JaltaRioCollectionView
        Get
            Return If(Lista Is Nothing, Nothing, New JaltaRioControls.JaltaRioCollectionView(Lista))
        End Get
    End Property

    Public Overrides Sub Envia_Propriedade_Alterada(<Runtime.CompilerServices.CallerMemberName> Optional Propriedade As String = Nothing)
        MyBase.Envia_Propriedade_Alterada(Propriedade)
        If Propriedade = "Lista" Then MyBase.Envia_Propriedade_Alterada("Lista_Mensagens")
    End Sub

    Private _Controlador_Configuracoes As Classe_Mensagens_Configuracoes
    ''' <summary>The user's message settings.</summary>
    Public ReadOnly Property Controlador_Configuracoes As Classe_Mensagens_Configuracoes
        Get
            If _Controlador_Configuracoes Is Nothing Then _Controlador_Configuracoes = New Classe_Mensagens_Configuracoes
            Return _Controlador_Configuracoes
        End Get
    End Property

    ''' <summary>The most messages a search reads (0: all).</summary>
    Public Property Limite_Pesquisa As Integer
        Get
            Return Qtde_Por_Pagina
        End Get
        Set(value As Integer)
            Qtde_Por_Pagina = value
        End Set
    End Property

    ''' <summary>The employee whose messages are listed or kept (message maintenance, settings).</summary>
    Public ReadOnly Property Detalhe_Funcionario As New Detalhes_Sub_Tabela(Of Funcionarios)(S9DbContext.Conexao, "Codigo", "Apelido", "Ordem")
    ''' <summary>The search filters by sender and by recipient.</summary>
    Public ReadOnly Property Detalhe_Funcionario_Envio_Filtro As New Detalhes_Sub_Tabela(Of Funcionarios)(S9DbContext.Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Funcionario_Recebimento_Filtro As New Detalhes_Sub_Tabela(Of Funcionarios)(S9DbContext.Conexao, "Codigo", "Apelido", "Ordem")

    ''' <summary>Which contacts the writing screen offers ("Contatos - Todos", "Contatos - Recentes", "Contatos - Grupos").</summary>
    Public Property Tipo_Lista_Contatos_Selecionada As String = "Contatos - Todos"

    ''' <summary>Whether a folder is being named or renamed on the folders manager.</summary>
    Public Property Editando_Pasta As Boolean

    Private _Controlador_Funcionarios As Classe_Mensagens_Funcionarios

    ''' <summary>The employees a message can be sent to (the active ones, by nickname), read when first asked.</summary>
    Public ReadOnly Property Controlador_Funcionarios As Classe_Mensagens_Funcionarios
        Get
            If _Controlador_Funcionarios Is Nothing Then
                _Controlador_Funcionarios = New Classe_Mensagens_Funcionarios(Conexao, Caminho_ArqID)
                _Controlador_Funcionarios.Executa_Pesquisa(_Controlador_Funcionarios.Contexto_Lista.Set(Of Funcionarios)().
                    Where(Function(F) Not F.Inativo).OrderBy(Function(F) F.Apelido), 1, Sem_Rastreamento:=True)
            End If
            Return _Controlador_Funcionarios
        End Get
    End Property

    ''' <summary>The photo file of the employee ("" when he has none).</summary>
    Public Function Retorna_Foto(Ordem_Funcionario As Integer) As String
        Dim Foto = Contexto_Linha.Set(Of Funcionarios)().Where(Function(F) F.Ordem = Ordem_Funcionario).Select(Function(F) F.Foto_Imagem).FirstOrDefault()
        Return If(Foto, "")
    End Function

    ''' <summary>The photo of the employee, for the header of a message (Nothing when he has none or the file is missing).</summary>
    Public Function Retorna_Foto_Usuario(Ordem_Funcionario As Integer) As Windows.Media.ImageSource
        Dim Arquivo = Retorna_Foto(Ordem_Funcionario)
        If Arquivo = "" OrElse Not IO.File.Exists(Arquivo) Then Return Nothing
        Dim Imagem As New Windows.Media.Imaging.BitmapImage
        Imagem.BeginInit()
        Imagem.CacheOption = Windows.Media.Imaging.BitmapCacheOption.OnLoad
        Imagem.UriSource = New Uri(IO.Path.GetFullPath(Arquivo))
        Imagem.EndInit()
        Imagem.Freeze()
        Return Imagem
    End Function

    Private _Controlador_Recentes As Classe_Ultimos_Acessos

    ''' <summary>The employees the user wrote to last (his recent contacts of the messages), read when first asked.</summary>
    Public ReadOnly Property Controlador_Recentes As Classe_Ultimos_Acessos
        Get
            If _Controlador_Recentes Is Nothing Then
                _Controlador_Recentes = New Classe_Ultimos_Acessos(Conexao, Caminho_ArqID, Ordem_Filial_Atual(), Ordem_Usuario_Atual(), "Mensagens")
                _Controlador_Recentes.Pesquisar_Ultimos_Acessos_Mensagens()
            End If
            Return _Controlador_Recentes
        End Get
    End Property

    ''' <summary>Raised when the recipients of a message sent were recorded as recent contacts (Controlador_Recentes read again).</summary>
    Public Event Gravacao_Recentes_Concluida()

    ''' <summary>Records the recipients as the user's recent contacts and reads them again.</summary>
    Private Sub Gravar_Recentes(Destinatarios As IEnumerable(Of View_Mensagens_Funcionarios))
        For Each Destinatario In Destinatarios
            Controlador_Recentes.Grava_Acesso(Destinatario.Ordem_Funcionario, If(Destinatario.Apelido, ""))
        Next
        Controlador_Recentes.Pesquisar_Ultimos_Acessos_Mensagens()
        RaiseEvent Gravacao_Recentes_Concluida()
    End Sub

    Private _Ordem_Funcionario_Pesquisa As Integer
    Private _Texto_Pesquisa As String = ""

    Public Shared Function Nome_Pasta(Pasta As Pastas_Basicas_Mensagem) As String
        Return Ex_Enumeradores.Ler_Nome(Pasta)
    End Function

#Region "Pesquisa"

    ''' <summary>The messages of which the employee has a copy in the folder, with the text in the subject, newest first.</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Funcionario = _Ordem_Funcionario_Pesquisa, Pasta = Pasta_Atual, Texto = _Texto_Pesquisa
        Dim Consulta = Contexto_Pesquisa.Set(Of View_Mensagens)().Include("View_Mensagens_Funcionarios").
            Where(Function(M) M.View_Mensagens_Funcionarios.Any(Function(C) C.Ordem_Funcionario = Funcionario AndAlso C.Pasta = Pasta))
        If Texto <> "" Then Consulta = Consulta.Where(Function(M) M.Assunto.Contains(Texto))
        Dim Remetente = CInt(Val(If(Detalhe_Funcionario_Envio_Filtro.Valor_Salvar, 0)))
        Dim Destinatario = CInt(Val(If(Detalhe_Funcionario_Recebimento_Filtro.Valor_Salvar, 0)))
        If Remetente <> 0 Then Consulta = Consulta.Where(Function(M) M.Ordem_Funcionario = Remetente)
        If Destinatario <> 0 Then Consulta = Consulta.Where(Function(M) M.View_Mensagens_Funcionarios.Any(Function(C) C.Ordem_Funcionario = Destinatario AndAlso C.Ordem_Funcionario <> M.Ordem_Funcionario))
        Return Consulta.OrderByDescending(Function(M) M.Data_Envio).ThenByDescending(Function(M) M.Ordem)
    End Function

    Private _Pagina As Integer = 1

    ''' <summary>The page of the folder a search reads (1 and up, Limite_Pesquisa messages a page).</summary>
    Public Property Pagina As Integer
        Get
            Return _Pagina
        End Get
        Set(value As Integer)
            _Pagina = Math.Max(value, 1)
        End Set
    End Property

    ''' <summary>Lists the messages of the employee's copies in the folder (the first search of the screen: his inbox), at the page asked, and builds the folders tree.</summary>
    Public Sub Executa_Consultas_Iniciais()
        _Ordem_Funcionario_Pesquisa = Ordem_Usuario_Atual()
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), Pagina)
        Preparar_Lista()
        Monta_Estrutura_Pastas()
    End Sub

    Public Function Pesquisar_Mensagens_Pasta_Selecionada(Ordem_Funcionario As Integer, Pasta As String, Acrescentar As Boolean) As Task
        Return Pesquisar_Mensagens_Pasta_Selecionada(Ordem_Funcionario, Pasta, "", Acrescentar)
    End Function

    ''' <summary>Lists the messages of the employee's copies in the folder whose subject has the text.</summary>
    Public Function Pesquisar_Mensagens_Pasta_Selecionada(Ordem_Funcionario As Integer, Pasta As String, Texto As String, Acrescentar As Boolean) As Task
        _Ordem_Funcionario_Pesquisa = Ordem_Funcionario
        Pasta_Atual = Pasta
        _Texto_Pesquisa = If(Texto, "").Trim()
        Return Task.Run(Sub()
                            Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Atualizar:=True, Acrescentar:=Acrescentar)
                            Preparar_Lista()
                        End Sub)
    End Function

    ''' <summary>How many of the user's copies in the folder are not read yet.</summary>
    Public Function Buscar_Contagem_Nao_Lidas(Pasta As String) As Integer
        Dim Funcionario = Ordem_Usuario_Atual()
        Return Contexto_Linha.Set(Of View_Mensagens_Funcionarios)().Count(Function(C) C.Ordem_Funcionario = Funcionario AndAlso C.Pasta = Pasta AndAlso Not C.Lida)
    End Function

    Private _Lista_Pastas As ObservableCollection(Of Funcionarios_Pastas_Mensagens)

    ''' <summary>
    ''' The user's folders with how many of his messages in each are not read yet (Total): the basic folders, then his
    ''' own folders by name. Read when first asked; a message read updates its folder's Total.
    ''' </summary>
    Public ReadOnly Property Lista_Pastas As ObservableCollection(Of Funcionarios_Pastas_Mensagens)
        Get
            If _Lista_Pastas Is Nothing Then
                Dim Funcionario = Ordem_Usuario_Atual()
                Dim Nomes = [Enum].GetValues(GetType(Pastas_Basicas_Mensagem)).Cast(Of Pastas_Basicas_Mensagem)().Select(Function(P) Nome_Pasta(P)).Distinct().ToList()
                Nomes.AddRange(Contexto_Linha.Set(Of Funcionarios_Pastas_Mensagens)().AsNoTracking().Where(Function(P) P.Ordem_Funcionario = Funcionario).
                               OrderBy(Function(P) P.Nome).Select(Function(P) P.Nome).ToList().Where(Function(N) Not Nomes.Contains(N)))
                _Lista_Pastas = New ObservableCollection(Of Funcionarios_Pastas_Mensagens)(
                    Nomes.Select(Function(N) New Funcionarios_Pastas_Mensagens With {.Ordem_Funcionario = Funcionario, .Nome = N, .Total = Buscar_Contagem_Nao_Lidas(N)}))
            End If
            Return _Lista_Pastas
        End Get
    End Property

    ''' <summary>How many of the user's copies are in the folder.</summary>
    Public Function Buscar_Contagem(Pasta As String) As Integer
        Dim Funcionario = Ordem_Usuario_Atual()
        Return Contexto_Linha.Set(Of View_Mensagens_Funcionarios)().Count(Function(C) C.Ordem_Funcionario = Funcionario AndAlso C.Pasta = Pasta)
    End Function

    Private _Controlador_Pastas As Classe_Funcionarios_Pastas_Mensagens

    ''' <summary>The user's own folders (folders manager, settings), made when first asked.</summary>
    Public ReadOnly Property Controlador_Pastas As Classe_Funcionarios_Pastas_Mensagens
        Get
            If _Controlador_Pastas Is Nothing Then _Controlador_Pastas = New Classe_Funcionarios_Pastas_Mensagens
            Return _Controlador_Pastas
        End Get
    End Property

    ''' <summary>Each listed message shows its copies and the folder of the user's copy.</summary>
    Private Sub Preparar_Lista()
        If Lista Is Nothing Then Exit Sub
        For Each Mensagem As View_Mensagens In Lista
            Mensagem.NView_Mensagens_Funcionarios = New ObservableCollection(Of View_Mensagens_Funcionarios)(Mensagem.View_Mensagens_Funcionarios)
            Mensagem.Pasta_Atual = Pasta_Atual
        Next
    End Sub

#End Region

#Region "Pastas, lidas e marcadas"

    ''' <summary>The user's copy of the message in the folder listed (or any copy of his).</summary>
    Public Function Copia_Usuario(Mensagem As View_Mensagens) As View_Mensagens_Funcionarios
        Dim Funcionario = Ordem_Usuario_Atual()
        Dim Copias = Mensagem.View_Mensagens_Funcionarios.Where(Function(C) C.Ordem_Funcionario = Funcionario).ToList()
        Return If(Copias.FirstOrDefault(Function(C) C.Pasta = Pasta_Atual), Copias.FirstOrDefault())
    End Function

    ''' <summary>Moves the user's copies of the messages to the folder.</summary>
    Public Function Altera_Pasta_Mensagens(Mensagens As IEnumerable(Of View_Mensagens), Pasta As String) As Task
        Dim Itens = Mensagens.ToList()
        Return Task.Run(Sub() Alterar_Copias(Itens, Sub(C) C.Pasta = Pasta))
    End Function

    Public Sub Altera_Pasta_Mensagem(Mensagem As View_Mensagens, Pasta As String)
        Alterar_Copias({Mensagem}, Sub(C) C.Pasta = Pasta)
    End Sub

    ''' <summary>Sends the messages to the trash; those already in the trash are deleted for the user.</summary>
    Public Function Exclui_Mensagens(Mensagens As IEnumerable(Of View_Mensagens)) As Task
        Dim Itens = Mensagens.ToList()
        Return Task.Run(Sub()
                            If Pasta_Atual = Nome_Pasta(Pastas_Basicas_Mensagem.Lixeira) Then
                                Apagar_Copias(Itens)
                            Else
                                Alterar_Copias(Itens, Sub(C) C.Pasta = Nome_Pasta(Pastas_Basicas_Mensagem.Lixeira))
                            End If
                        End Sub)
    End Function

    ''' <summary>Deletes the user's copy of the message (a message no copy is left of is deleted).</summary>
    Public Sub Exclui_Mensagem(Mensagem As View_Mensagens)
        Apagar_Copias({Mensagem})
    End Sub

    ''' <summary>Deletes the user's copies in the trash.</summary>
    Public Function Limpa_Lixeira() As Task(Of Boolean)
        Dim Funcionario = Ordem_Usuario_Atual()
        Dim Lixeira = Nome_Pasta(Pastas_Basicas_Mensagem.Lixeira)
        Return Task.Run(Function()
                            Using Contexto = Novo_Contexto()
                                Dim Copias = Contexto.Set(Of View_Mensagens_Funcionarios)().Where(Function(C) C.Ordem_Funcionario = Funcionario AndAlso C.Pasta = Lixeira).ToList()
                                Contexto.Set(Of View_Mensagens_Funcionarios)().RemoveRange(Copias)
                                Contexto.SaveChanges()
                                Apagar_Sem_Copias(Contexto)
                            End Using
                            Return True
                        End Function)
    End Function

    Public Function Alternar_Mensagens_Marcadas(Mensagens As IEnumerable(Of View_Mensagens), Marcar As Boolean) As Task
        Dim Itens = Mensagens.ToList()
        Return Task.Run(Sub() Alterar_Copias(Itens, Sub(C) C.Marcada = Marcar))
    End Function

    Public Function Alternar_Mensagens_Lidas(Mensagens As IEnumerable(Of View_Mensagens), Lidas As Boolean) As Task
        Dim Itens = Mensagens.ToList()
        Return Task.Run(Sub() Alterar_Copias(Itens, Sub(C) C.Lida = Lidas))
    End Function

    Public Function Alternar_Mensagem_Marcada(Mensagem As View_Mensagens, Marcar As Boolean) As Task
        Return Task.Run(Sub() Alterar_Copias({Mensagem}, Sub(C) C.Marcada = Marcar))
    End Function

    ''' <summary>A message opened is read.</summary>
    Public Sub Alternar_Mensagem_Lida(Mensagem As View_Mensagens)
        Alterar_Copias({Mensagem}, Sub(C) C.Lida = True)
    End Sub

    ''' <summary>The warning before moving or deleting selected messages of which some are marked (those stay).</summary>
    Public Function Verifica_Qtde_Marcadas(Mensagens As IEnumerable(Of View_Mensagens)) As String
        Dim Marcadas = Mensagens.Count(Function(M) Copia_Usuario(M) IsNot Nothing AndAlso Copia_Usuario(M).Marcada)
        If Marcadas = 0 Then Return ""
        Return If(Marcadas = 1, "Uma das mensagens selecionadas está marcada e não será alterada.",
                  Marcadas & " das mensagens selecionadas estão marcadas e não serão alteradas.") & " Deseja continuar?"
    End Function

    ''' <summary>Changes the user's copies of the messages and writes them.</summary>
    Private Sub Alterar_Copias(Mensagens As IEnumerable(Of View_Mensagens), Alteracao As Action(Of View_Mensagens_Funcionarios))
        Dim Ordens = Mensagens.Select(Function(M) Copia_Usuario(M)).Where(Function(C) C IsNot Nothing).Select(Function(C) C.Ordem).ToList()
        Using Contexto = Novo_Contexto()
            For Each Copia In Contexto.Set(Of View_Mensagens_Funcionarios)().Where(Function(C) Ordens.Contains(C.Ordem)).ToList()
                Alteracao(Copia)
            Next
            Contexto.SaveChanges()
        End Using
        For Each Mensagem In Mensagens
            Dim Copia = Copia_Usuario(Mensagem)
            If Copia IsNot Nothing Then Alteracao(Copia)
        Next
    End Sub

    Private Sub Apagar_Copias(Mensagens As IEnumerable(Of View_Mensagens))
        Dim Ordens = Mensagens.Select(Function(M) Copia_Usuario(M)).Where(Function(C) C IsNot Nothing).Select(Function(C) C.Ordem).ToList()
        Using Contexto = Novo_Contexto()
            Contexto.Set(Of View_Mensagens_Funcionarios)().RemoveRange(Contexto.Set(Of View_Mensagens_Funcionarios)().Where(Function(C) Ordens.Contains(C.Ordem)).ToList())
            Contexto.SaveChanges()
            Apagar_Sem_Copias(Contexto)
        End Using
    End Sub

    ''' <summary>A message no employee keeps a copy of is deleted.</summary>
    Private Shared Sub Apagar_Sem_Copias(Contexto As S9DbContext)
        Dim Orfas = Contexto.Set(Of View_Mensagens)().Where(Function(M) Not M.View_Mensagens_Funcionarios.Any()).ToList()
        If Orfas.Count = 0 Then Exit Sub
        Contexto.Set(Of View_Mensagens)().RemoveRange(Orfas)
        Contexto.SaveChanges()
    End Sub

    Private Function Novo_Contexto() As S9DbContext
        Return S9DbContext.Conectar(Conexao, Caminho_ArqID, False)
    End Function

#End Region

#Region "Escrever e enviar"

    ''' <summary>A new message of the user.</summary>
    Public Function Prepara_Nova_Mensagem() As View_Mensagens
        Dim Mensagem As New View_Mensagens With {.Ordem_Funcionario = Ordem_Usuario_Atual(), .Assunto = "", .Texto_RTF = ""}
        Mensagem.NView_Mensagens_Funcionarios = New ObservableCollection(Of View_Mensagens_Funcionarios)
        Return Mensagem
    End Function

    ''' <summary>
    ''' A reply (to the sender), a reply to all (the sender and the other recipients but the user) or a forward (no
    ''' recipient) of the message, with its subject prefixed and its text kept.
    ''' </summary>
    Public Function Prepara_Resposta_Encaminhada(Tipo As Tipo_Nova_Mensagem, Original As View_Mensagens) As View_Mensagens
        Dim Mensagem = Prepara_Nova_Mensagem()
        Dim Prefixo = If(Tipo = Tipo_Nova_Mensagem.ENCAMINHAR, "ENC: ", "RE: ")
        Dim Assunto = If(Original.Assunto, "")
        Mensagem.Assunto = If(Assunto.StartsWith(Prefixo), Assunto, Prefixo & Assunto)
        Mensagem.Texto_RTF = Original.Texto_RTF
        Mensagem.Texto = Original.Texto
        Dim Usuario = Ordem_Usuario_Atual()
        Dim Destinatarios As New List(Of Integer)
        Select Case Tipo
            Case Tipo_Nova_Mensagem.RESPOSTA
                Destinatarios.Add(Original.Ordem_Funcionario)
            Case Tipo_Nova_Mensagem.RESPONDER_TODOS
                Destinatarios.Add(Original.Ordem_Funcionario)
                Destinatarios.AddRange(Original.View_Mensagens_Funcionarios.Select(Function(C) C.Ordem_Funcionario))
        End Select
        For Each Ordem In Destinatarios.Distinct().Where(Function(O) O <> 0 AndAlso O <> Usuario)
            Dim Copia = Original.View_Mensagens_Funcionarios.FirstOrDefault(Function(C) C.Ordem_Funcionario = Ordem)
            Mensagem.NView_Mensagens_Funcionarios.Add(New View_Mensagens_Funcionarios With {.Ordem_Funcionario = Ordem, .Apelido = If(Copia Is Nothing, "", Copia.Apelido)})
        Next
        Return Mensagem
    End Function

    ''' <summary>
    ''' Sends the message: the sender keeps a read copy in the sent folder and each recipient gets an unread copy in his
    ''' inbox. A draft being sent leaves the drafts. Recipients and subject are required.
    ''' </summary>
    Public Sub Enviar_Mensagem(Mensagem As View_Mensagens)
        Dim Destinatarios = Destinatarios_Da(Mensagem)
        If Destinatarios.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Para", "Informe ao menos um destinatário.")
        If String.IsNullOrWhiteSpace(Mensagem.Assunto) Then Throw New Campo_Obrigatorio_Branco("Assunto")
        Dim Copias = Destinatarios.Select(Function(D) New View_Mensagens_Funcionarios With {
                         .Ordem_Funcionario = D.Ordem_Funcionario, .Apelido = D.Apelido, .Pasta = Nome_Pasta(Pastas_Basicas_Mensagem.Meu_E_mail)}).ToList()
        Copias.Add(New View_Mensagens_Funcionarios With {.Ordem_Funcionario = Ordem_Usuario_Atual(), .Pasta = Nome_Pasta(Pastas_Basicas_Mensagem.Enviado), .Lida = True})
        Gravar_Mensagem(Mensagem, Copias)
        Gravar_Recentes(Destinatarios)
    End Sub

    ''' <summary>A new message of the user is the row written (Linha).</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ordem_Funcionario = Ordem_Usuario_Atual()
        Linha.Assunto = ""
        Linha.Texto_RTF = ""
        Linha.NView_Mensagens_Funcionarios = New ObservableCollection(Of View_Mensagens_Funcionarios)
    End Sub

    ''' <summary>The message written (Linha) is sent; its text is required as well as its recipients and subject.</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha Is Nothing Then Throw New InvalidOperationException("Não há mensagem para enviar.")
        If Destinatarios_Da(Linha).Count > 0 AndAlso Not String.IsNullOrWhiteSpace(Linha.Assunto) AndAlso
           String.IsNullOrWhiteSpace(If(Linha.Texto, "")) AndAlso String.IsNullOrWhiteSpace(If(Linha.Texto_RTF, "")) Then
            Throw New Campo_Obrigatorio_Branco("Mensagem", "Escreva a mensagem.")
        End If
        Enviar_Mensagem(Linha)
    End Sub

    ''' <summary>Keeps the message being written in the user's drafts (recipients are kept with it, without copies).</summary>
    Public Function Gravar_Rascunho(Mensagem As View_Mensagens) As Task
        Dim Copias As New List(Of View_Mensagens_Funcionarios) From {
            New View_Mensagens_Funcionarios With {.Ordem_Funcionario = Ordem_Usuario_Atual(), .Pasta = Nome_Pasta(Pastas_Basicas_Mensagem.Rascunho), .Lida = True}}
        Return Task.Run(Sub() Gravar_Mensagem(Mensagem, Copias))
    End Function

    Private Shared Function Destinatarios_Da(Mensagem As View_Mensagens) As List(Of View_Mensagens_Funcionarios)
        Dim Lista = If(Mensagem.NView_Mensagens_Funcionarios, Mensagem.View_Mensagens_Funcionarios)
        Dim Do_Remetente = {Nome_Pasta(Pastas_Basicas_Mensagem.Enviado), Nome_Pasta(Pastas_Basicas_Mensagem.Rascunho)}
        Return Lista.Where(Function(C) C.Ordem_Funcionario <> 0 AndAlso Not Do_Remetente.Contains(C.Pasta)).
            GroupBy(Function(C) C.Ordem_Funcionario).Select(Function(G) G.First()).ToList()
    End Function

    ''' <summary>Writes the message (a draft is replaced) with the copies.</summary>
    Private Sub Gravar_Mensagem(Mensagem As View_Mensagens, Copias As List(Of View_Mensagens_Funcionarios))
        Using Contexto = Novo_Contexto()
            Dim Linha_Gravar As View_Mensagens = Nothing
            If Mensagem.Ordem <> 0 Then
                Linha_Gravar = Contexto.Set(Of View_Mensagens)().Include("View_Mensagens_Funcionarios").FirstOrDefault(Function(M) M.Ordem = Mensagem.Ordem)
            End If
            If Linha_Gravar Is Nothing Then
                Linha_Gravar = New View_Mensagens
                Contexto.Set(Of View_Mensagens)().Add(Linha_Gravar)
            Else
                Contexto.Set(Of View_Mensagens_Funcionarios)().RemoveRange(Linha_Gravar.View_Mensagens_Funcionarios.ToList())
            End If
            Linha_Gravar.Ordem_Funcionario = Ordem_Usuario_Atual()
            Linha_Gravar.Assunto = Mensagem.Assunto
            Linha_Gravar.Texto_RTF = Mensagem.Texto_RTF
            Linha_Gravar.Texto = Mensagem.Texto
            Linha_Gravar.Urgente = Mensagem.Urgente
            Linha_Gravar.Data_Envio = Contexto.MSSQL_GetDate()
            For Each Copia In Copias
                Linha_Gravar.View_Mensagens_Funcionarios.Add(Copia)
            Next
            Contexto.SaveChanges()
            Mensagem.Ordem = Linha_Gravar.Ordem
        End Using
    End Sub

#End Region

#Region "Tela do escritório"

    ''' <summary>The folders tree of the office messages screen (Itens) and whether it shows.</summary>
    Public Class Estrutura_Pastas
        Public Property Itens As New ObservableCollection(Of Pasta_Gerenciador)
        Public Property Mostrar_Navegador_TreeView As Boolean = True
    End Class

    Private _Estrutura_Escritorio_Mensagens As New Estrutura_Pastas

    Public ReadOnly Property Estrutura_Escritorio_Mensagens As Estrutura_Pastas
        Get
            Return _Estrutura_Escritorio_Mensagens
        End Get
    End Property

    ''' <summary>The basic folders, then Minhas Pastas holding the user's own folders, each with its unread messages.</summary>
    Public Shared Function Estrutura(Nao_Lidas As IEnumerable(Of Pasta_Gerenciador), Pastas_Proprias As IEnumerable(Of String)) As Estrutura_Pastas
        Dim Quantidades = Nao_Lidas.GroupBy(Function(P) P.Pasta).ToDictionary(Function(G) G.Key, Function(G) G.Sum(Function(P) P.Quantidade))
        Dim Qtde = Function(Nome As String) If(Quantidades.ContainsKey(Nome), Quantidades(Nome), 0)
        Dim Resultado As New Estrutura_Pastas
        For Each Nome In [Enum].GetValues(GetType(Pastas_Basicas_Mensagem)).Cast(Of Pastas_Basicas_Mensagem)().Select(Function(P) Nome_Pasta(P)).Distinct()
            Resultado.Itens.Add(New Pasta_Gerenciador With {.Pasta = Nome, .Quantidade = Qtde(Nome)})
        Next
        Dim Minhas As New Pasta_Gerenciador With {.Pasta = "Minhas Pastas"}
        For Each Nome In Pastas_Proprias.Distinct().OrderBy(Function(N) N)
            Minhas.Itens.Add(New Pasta_Gerenciador With {.Pasta = Nome, .Quantidade = Qtde(Nome)})
        Next
        Minhas.Quantidade = Minhas.Itens.Sum(Function(P) P.Quantidade)
        Resultado.Itens.Add(Minhas)
        Return Resultado
    End Function

    ''' <summary>Builds the folders tree of the user with his unread messages.</summary>
    Public Sub Monta_Estrutura_Pastas()
        Dim Funcionario = Ordem_Usuario_Atual()
        Dim Nao_Lidas = Contexto_Linha.Set(Of View_Mensagens_Funcionarios)().Where(Function(C) C.Ordem_Funcionario = Funcionario AndAlso Not C.Lida).
            GroupBy(Function(C) C.Pasta).Select(Function(G) New With {.Pasta = G.Key, .Quantidade = G.Count()}).ToList()
        Dim Proprias = Contexto_Linha.Set(Of Funcionarios_Pastas_Mensagens)().Where(Function(P) P.Ordem_Funcionario = Funcionario).Select(Function(P) P.Nome).ToList()
        _Estrutura_Escritorio_Mensagens = Estrutura(Nao_Lidas.Select(Function(P) New Pasta_Gerenciador With {.Pasta = P.Pasta, .Quantidade = P.Quantidade}), Proprias)
        Envia_Propriedade_Alterada("Estrutura_Escritorio_Mensagens")
    End Sub

    ''' <summary>
    ''' Lists the user's messages of the folder listed, from the sender and to the recipient chosen as filters, and
    ''' builds the folders tree again. Validar_Filtros: a sender or recipient code typed must be found.
    ''' </summary>
    Public Async Function Pesquisa_Mensagens(Validar_Filtros As Boolean) As Task(Of Boolean)
        If Validar_Filtros Then
            If Not String.IsNullOrWhiteSpace(CStr(Detalhe_Funcionario_Envio_Filtro.Valor_Chave)) AndAlso Val(If(Detalhe_Funcionario_Envio_Filtro.Valor_Salvar, 0)) = 0 Then Throw New Campo_Incorreto("Remetente", "Funcionário remetente não encontrado.")
            If Not String.IsNullOrWhiteSpace(CStr(Detalhe_Funcionario_Recebimento_Filtro.Valor_Chave)) AndAlso Val(If(Detalhe_Funcionario_Recebimento_Filtro.Valor_Salvar, 0)) = 0 Then Throw New Campo_Incorreto("Destinatário", "Funcionário destinatário não encontrado.")
        End If
        _Ordem_Funcionario_Pesquisa = Ordem_Usuario_Atual()
        Await Task.Run(Sub()
                           Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Atualizar:=True)
                           Preparar_Lista()
                       End Sub)
        Monta_Estrutura_Pastas()
        Return True
    End Function

    ''' <summary>Lists the messages of the folder chosen in the tree.</summary>
    Public Function Pesquisar_Conteudo_Pasta(Pasta As Funcionarios_Pastas_Mensagens) As Task(Of Boolean)
        If Pasta IsNot Nothing Then Pasta_Atual = Pasta.Nome
        Return Pesquisa_Mensagens(False)
    End Function

    ''' <summary>Moves the user's copies of the messages (the marked ones stay) to the folder and lists the folder again.</summary>
    Public Async Function Alterar_Pasta(Pasta As String, Mensagens As IEnumerable(Of View_Mensagens)) As Task(Of Boolean)
        Await Altera_Pasta_Mensagens(Nao_Marcadas(Mensagens), Pasta)
        Return Await Pesquisa_Mensagens(False)
    End Function

    ''' <summary>Sends the message to the trash (deletes it when it is there already) and lists the folder again.</summary>
    Public Function Excluir_Mensagem(Mensagem As View_Mensagens) As Task(Of Boolean)
        Return Excluir_Mensagem({Mensagem})
    End Function

    ''' <summary>Sends the messages (the marked ones stay) to the trash, or deletes them there, and lists the folder again.</summary>
    Public Async Function Excluir_Mensagem(Mensagens As IEnumerable(Of View_Mensagens)) As Task(Of Boolean)
        Await Exclui_Mensagens(Nao_Marcadas(Mensagens))
        Return Await Pesquisa_Mensagens(False)
    End Function

    Private Function Nao_Marcadas(Mensagens As IEnumerable(Of View_Mensagens)) As List(Of View_Mensagens)
        Return Mensagens.Where(Function(M) Copia_Usuario(M) Is Nothing OrElse Not Copia_Usuario(M).Marcada).ToList()
    End Function

    ''' <summary>Turns the mark of the user's copy of the message over.</summary>
    Public Async Function Alterar_Marcadas(Mensagem As View_Mensagens) As Task(Of Boolean)
        Dim Copia = Copia_Usuario(Mensagem)
        Await Alternar_Mensagem_Marcada(Mensagem, Copia Is Nothing OrElse Not Copia.Marcada)
        Return True
    End Function

    Public Async Function Marcar_Desmarcar_Mensagem(Mensagem As View_Mensagens, Valor As Boolean) As Task(Of Boolean)
        Await Alternar_Mensagem_Marcada(Mensagem, Valor)
        Return True
    End Function

    ''' <summary>Turns the user's copy of the message read or unread; the unread counts of the tree follow.</summary>
    Public Async Function Alterar_Lidas(Mensagem As View_Mensagens) As Task(Of Boolean)
        Dim Copia = Copia_Usuario(Mensagem)
        Await Alternar_Mensagens_Lidas({Mensagem}, Copia Is Nothing OrElse Not Copia.Lida)
        Monta_Estrutura_Pastas()
        Return True
    End Function

    ''' <summary>Prints the message.</summary>
    Public Async Function Imprimir_Mensagem(Mensagem As View_Mensagens) As Task(Of Boolean)
        Dim Relatorio_Mensagem As New Classe_Mensagens_Relatorio
        Await Task.Run(Sub() Relatorio_Mensagem.Pesquisa_Mensagens(True, Mensagem.Ordem))
        Relatorio_Mensagem.Abrir_Relatorios()
        Return True
    End Function

    ''' <summary>Clears the search filters (sender, recipient).</summary>
    Public Sub Limpa_Propriedades()
        For Each Filtro In {Detalhe_Funcionario_Envio_Filtro, Detalhe_Funcionario_Recebimento_Filtro}
            Filtro.Desabilita_Buscas = True
            Filtro.Valor_Salvar = Nothing
            Filtro.Valor_Chave = Nothing
            Filtro.Valor_Detalhe = Nothing
            Filtro.Desabilita_Buscas = False
        Next
    End Sub

#End Region

#Region "Manutenção"

    ''' <summary>
    ''' A folder of an employee with how many messages it holds, for the maintenance screen and the office screen's tree
    ''' (which takes it as the employee's folder, Funcionarios_Pastas_Mensagens, by its Nome).
    ''' </summary>
    Public Class Pasta_Gerenciador
        Inherits Funcionarios_Pastas_Mensagens
        Public Property Pasta As String
            Get
                Return Nome
            End Get
            Set(value As String)
                Nome = value
            End Set
        End Property
        Public Property Quantidade As Integer
        ''' <summary>The folders under it (the employee's own folders under Minhas Pastas).</summary>
        Public Property Itens As New ObservableCollection(Of Pasta_Gerenciador)
        ''' <summary>Whether its count shows (it has unread messages).</summary>
        Public ReadOnly Property Mostrar_Contador As Boolean
            Get
                Return Quantidade > 0
            End Get
        End Property
    End Class

    ''' <summary>The folders of the employee whose messages are kept or deleted.</summary>
    Public ReadOnly Property Lista_Pastas_Gerenciador As New ObservableCollection(Of Pasta_Gerenciador)

    Private _Selecionado_Lista_Pastas As Pasta_Gerenciador

    ''' <summary>The folder chosen on the maintenance screen (it becomes the folder listed).</summary>
    Public Property Selecionado_Lista_Pastas As Pasta_Gerenciador
        Get
            Return _Selecionado_Lista_Pastas
        End Get
        Set(value As Pasta_Gerenciador)
            _Selecionado_Lista_Pastas = value
            If value IsNot Nothing Then Pasta_Atual = value.Pasta
            Envia_Propriedade_Alterada("Selecionado_Lista_Pastas")
        End Set
    End Property

    ''' <summary>What is kept of the folder: nothing (Check_Tudo), or what any rule marked keeps: the newest messages
    ''' (Check_Quantidade), those of the last days (Check_Dias), those of a period (Check_Periodo: Data_Inicio_Manter
    ''' to Data_Fim_Manter).</summary>
    Public Property Check_Tudo As Boolean
    Public Property Check_Quantidade As Boolean
    Public Property Check_Dias As Boolean
    Public Property Check_Periodo As Boolean
    Public Property Quantidade_Mensagens_Manter As Integer
    Public Property Quantidade_Dias_Manter As Integer
    Public Property Data_Inicio_Manter As Date?
    Public Property Data_Fim_Manter As Date?

    ''' <summary>Lists the employee's folders with how many messages each holds.</summary>
    Public Sub Pesquisar_Pastas_Funcionario_Gerenciador(Ordem_Funcionario As Integer)
        Dim Pastas = Contexto_Linha.Set(Of View_Mensagens_Funcionarios)().Where(Function(C) C.Ordem_Funcionario = Ordem_Funcionario).
            GroupBy(Function(C) C.Pasta).Select(Function(G) New With {.Pasta = G.Key, .Quantidade = G.Count()}).OrderBy(Function(P) P.Pasta).ToList()
        Lista_Pastas_Gerenciador.Clear()
        For Each Pasta In Pastas
            Lista_Pastas_Gerenciador.Add(New Pasta_Gerenciador With {.Pasta = Pasta.Pasta, .Quantidade = Pasta.Quantidade})
        Next
    End Sub

    ''' <summary>The employee's folders as the maintenance tree shows them, each with how many messages it holds.</summary>
    Public Function Pastas_Funcionario_Gerenciador(Ordem_Funcionario As Integer) As List(Of Funcionarios_Pastas_Mensagens)
        Pesquisar_Pastas_Funcionario_Gerenciador(Ordem_Funcionario)
        Return Arvore_Pastas(Lista_Pastas_Gerenciador)
    End Function

    ''' <summary>
    ''' The tree of folders: the basic folders first, then "Minhas Pastas" holding the employee's own folders (the
    ''' other folders his messages sit in), its total the sum of theirs. A folder with no message counts 0.
    ''' </summary>
    Public Shared Function Arvore_Pastas(Contagens As IEnumerable(Of Pasta_Gerenciador)) As List(Of Funcionarios_Pastas_Mensagens)
        Dim Quantidades = Contagens.GroupBy(Function(P) P.Pasta).ToDictionary(Function(G) G.Key, Function(G) G.Sum(Function(P) P.Quantidade))
        Dim Basicas = [Enum].GetValues(GetType(Pastas_Basicas_Mensagem)).Cast(Of Pastas_Basicas_Mensagem)().Select(Function(P) Nome_Pasta(P)).Distinct().ToList()
        Dim Arvore = Basicas.Select(Function(Nome) New Funcionarios_Pastas_Mensagens With {.Nome = Nome, .Total = If(Quantidades.ContainsKey(Nome), Quantidades(Nome), 0)}).ToList()
        Dim Minhas As New Funcionarios_Pastas_Mensagens With {.Nome = "Minhas Pastas"}
        Minhas.Sub_Pastas = New ObservableCollection(Of Funcionarios_Pastas_Mensagens)(
            Quantidades.Where(Function(P) Not Basicas.Contains(P.Key)).OrderBy(Function(P) P.Key).
            Select(Function(P) New Funcionarios_Pastas_Mensagens With {.Nome = P.Key, .Total = P.Value, .Pasta_Mae = Minhas}))
        Minhas.Total = Minhas.Sub_Pastas.Sum(Function(P) P.Total)
        Arvore.Add(Minhas)
        Return Arvore
    End Function

    ''' <summary>Checks the folder and what is kept before the messages are deleted.</summary>
    Public Sub Valida_Campos_Gerenciador()
        If Selecionado_Lista_Pastas Is Nothing Then Throw New Campo_Obrigatorio_Branco("Pasta", "Selecione a pasta.")
        If Check_Tudo Then Exit Sub
        ' Each rule marked is checked (the upkeep screen marks several at once); with none marked, the period's.
        If Check_Quantidade AndAlso (Quantidade_Mensagens_Manter < 1 OrElse Quantidade_Mensagens_Manter > 999999999) Then Throw New Campo_Obrigatorio_Branco("Quantidade mensagens", "Informe quantas mensagens manter (entre 1 e 999999999).")
        If Check_Dias AndAlso (Quantidade_Dias_Manter < 1 OrElse Quantidade_Dias_Manter > 999999999) Then Throw New Campo_Obrigatorio_Branco("Dias a manter", "Informe quantos dias manter (entre 1 e 999999999).")
        If Check_Periodo OrElse Not (Check_Quantidade OrElse Check_Dias) Then
            If Not Data_Inicio_Manter.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial")
            If Not Data_Fim_Manter.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final")
            If Data_Inicio_Manter.Value > Data_Fim_Manter.Value Then Throw New Campo_Incorreto("Data Inicial", "A data inicial deve ser anterior à data final.")
        End If
    End Sub

    ''' <summary>
    ''' Deletes the messages of the folder chosen on the manager for the employee chosen, keeping by
    ''' Quais: 0 none, 1 the newest Quantidade_Mensagens_Manter, 2 those of the last Quantidade_Dias_Manter
    ''' days, 3 those of the period. False when no option is chosen.
    ''' </summary>
    Public Async Function Apagar_Mensagens(Quais As Integer) As Task(Of Boolean)
        If Quais < 0 OrElse Quais > 3 Then Return False
        Check_Tudo = Quais = 0
        Check_Quantidade = Quais = 1
        Check_Dias = Quais = 2
        Check_Periodo = Quais = 3
        Valida_Campos_Gerenciador()
        Dim Ordem_Funcionario = CInt(Val(If(Detalhe_Funcionario.Valor_Salvar, 0)))
        If Ordem_Funcionario = 0 Then Throw New Campo_Obrigatorio_Branco("Funcionário")
        Await Apagar_Mensagens(Ordem_Funcionario, Selecionado_Lista_Pastas.Pasta)
        Pesquisar_Pastas_Funcionario_Gerenciador(Ordem_Funcionario)
        Return True
    End Function

    ''' <summary>Deletes the employee's messages of the folder that the rules marked do not keep (Mensagens_A_Apagar).</summary>
    Public Async Function Apagar_Mensagens(Ordem_Funcionario As Integer, Pasta As String) As Task
        Pasta_Atual = Pasta
        Dim Mensagens As List(Of View_Mensagens)
        Using Contexto = Novo_Contexto()
            Mensagens = Contexto.Set(Of View_Mensagens)().Include("View_Mensagens_Funcionarios").AsNoTracking().
                Where(Function(M) M.View_Mensagens_Funcionarios.Any(Function(C) C.Ordem_Funcionario = Ordem_Funcionario AndAlso C.Pasta = Pasta)).ToList()
        End Using
        Await Exclui_Mensagens_Gerenciador(Mensagens, Ordem_Funcionario)
    End Function

    ''' <summary>Deletes the employee's copies of the listed messages (the folder's) that are not kept.</summary>
    Public Function Exclui_Mensagens_Gerenciador(Mensagens As IEnumerable, Ordem_Funcionario As Integer) As Task
        Dim Lista = Mensagens.Cast(Of View_Mensagens)().ToList()
        Dim Apagar = Mensagens_A_Apagar(Lista, Date.Today)
        Dim Pasta = Pasta_Atual
        Dim Ordens_Copias = Lista.Where(Function(M) Apagar.Contains(M.Ordem)).SelectMany(Function(M) M.View_Mensagens_Funcionarios).
            Where(Function(C) C.Ordem_Funcionario = Ordem_Funcionario AndAlso C.Pasta = Pasta).Select(Function(C) C.Ordem).ToList()
        Return Task.Run(Sub()
                            Using Contexto = Novo_Contexto()
                                Contexto.Set(Of View_Mensagens_Funcionarios)().RemoveRange(Contexto.Set(Of View_Mensagens_Funcionarios)().Where(Function(C) Ordens_Copias.Contains(C.Ordem)).ToList())
                                Contexto.SaveChanges()
                                Apagar_Sem_Copias(Contexto)
                            End Using
                        End Sub)
    End Function

    ''' <summary>
    ''' The Ordem of the messages that no rule marked keeps (Hoje: the day the last days count from); a rule with no
    ''' value (0 messages, 0 days, a period without both dates) keeps none.
    ''' </summary>
    Public Function Mensagens_A_Apagar(Mensagens As IEnumerable(Of View_Mensagens), Hoje As Date) As List(Of Integer)
        Dim Lista = Mensagens.OrderByDescending(Function(M) M.Data_Envio).ToList()
        Dim Mantidas As New List(Of View_Mensagens)
        If Not Check_Tudo Then
            If Check_Quantidade Then Mantidas.AddRange(Lista.Take(Math.Max(Quantidade_Mensagens_Manter, 0)))
            If Check_Dias AndAlso Quantidade_Dias_Manter > 0 Then
                Dim Desde = Hoje.Date.AddDays(-(Quantidade_Dias_Manter - 1))
                Mantidas.AddRange(Lista.Where(Function(M) M.Data_Envio >= Desde))
            End If
            If Check_Periodo AndAlso Data_Inicio_Manter.HasValue AndAlso Data_Fim_Manter.HasValue Then
                Mantidas.AddRange(Lista.Where(Function(M) M.Data_Envio.Date >= Data_Inicio_Manter.Value.Date AndAlso M.Data_Envio.Date <= Data_Fim_Manter.Value.Date))
            End If
        End If
        Dim Ordens_Mantidas = Mantidas.Select(Function(M) M.Ordem).ToList()
        Return Lista.Select(Function(M) M.Ordem).Where(Function(O) Not Ordens_Mantidas.Contains(O)).ToList()
    End Function

#End Region

End Class

Imports Xunit.Abstractions
Imports Xunit.Sdk

<Assembly: Xunit.TestFramework("Tests.Inicio_Testes", "Tests")>
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs before any test: Entity Framework takes the fixed server version only when it is registered before the
''' first context of the run, whichever test class comes first. The test classes run one after another, since some
''' set the program's current user, branch or connection (Ambiente), which the others read.
''' </summary>
Public Class Inicio_Testes
    Inherits XunitTestFramework

    Public Sub New(Mensagens As IMessageSink)
        MyBase.New(Mensagens)
        Versao_Fixa.Registrar()
    End Sub

End Class

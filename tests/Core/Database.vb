' Test support: names no earlier run has used. The stand-in's client and SqlFact are in tests/Shared/StandIn.vb.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Database
    ''' <summary>A name no earlier run has used, so tests on the shared database do not meet.</summary>
    Public Function Unique(prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function
End Module

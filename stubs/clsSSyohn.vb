' Stand-in for the shared clsSSyohn library: only the connection fields the program sets.
Namespace clsSSyohn

    Public Class mclsSSyohn
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
    End Class

End Namespace

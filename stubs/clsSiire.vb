' Stand-in for the shared clsSiire library: only the connection fields the program sets.
Namespace clsSiire

    Public Class mclsSiire
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
    End Class

End Namespace

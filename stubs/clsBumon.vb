' Stand-in for the shared clsBumon library: only the connection fields the program sets.
Namespace clsBumon

    Public Class mclsBumon
        Public mcnnMate As System.Data.OracleClient.OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
    End Class

End Namespace

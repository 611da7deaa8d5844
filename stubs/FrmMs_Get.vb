' Stand-in for the shared FrmMs_Get master lookup screen: only the connection field the program sets.
Namespace FrmMs_Get

    Public Class FrmMs_Get
        Public mcnnMate As System.Data.OracleClient.OracleConnection
    End Class

End Namespace

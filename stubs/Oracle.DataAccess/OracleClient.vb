' Stand-in for Oracle's client library Oracle.DataAccess, which no registry here serves. It holds
' only the types that AP_Oracle creates by name, and no database is behind them.
Namespace Oracle.DataAccess.Client

    Public Class OracleConnection
        Public Property ConnectionString As String
    End Class

    Public Class OracleCommand
    End Class

    Public Class OracleParameter
    End Class

    Public Class OracleBulkCopy
        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property ConnectionString As String
    End Class

    Public Enum OracleDbType
        Varchar2
        Int32
        [Decimal]
        [Date]
    End Enum

End Namespace

Imports System.IO
Imports LDRakshakDll.Apex.LDRakshak.Dll
Imports Oracle.DataAccess.Client
Imports Xunit

Public Class AP_OracleTests

    <Fact>
    Public Sub CreatesTheLibrarysObjectsWhereItLies()
        ' The current directory is saved and put back in Finally, because it is shared by the
        ' whole process and the two tests expect different results depending on it.
        Dim before = Environment.CurrentDirectory
        Try
            ' With the test output folder as the current directory, each factory must return an
            ' object of the matching Oracle client type and pass the connection string through.
            Environment.CurrentDirectory = AppContext.BaseDirectory
            Assert.Equal("Data Source=db", Assert.IsType(Of OracleConnection)(AP_Oracle.OraConnection("Data Source=db")).ConnectionString)
            Assert.Equal("Data Source=bulk", Assert.IsType(Of OracleBulkCopy)(AP_Oracle.OraBulkCopy("Data Source=bulk")).ConnectionString)
            Assert.IsType(Of OracleCommand)(AP_Oracle.OraCommand())
            Assert.IsType(Of OracleParameter)(AP_Oracle.OraParameter())
            ' OraDbType gives back the enum's Type, not one of its values.
            Assert.Equal(GetType(OracleDbType), AP_Oracle.OraDbType())
        Finally
            Environment.CurrentDirectory = before
        End Try
    End Sub

    <Fact>
    Public Sub GivesNothingWithoutTheLibrary()
        Dim before = Environment.CurrentDirectory
        ' A new empty temporary folder becomes the current directory; the Directory.Delete in
        ' Finally works only while the folder stays empty.
        Dim empty = Directory.CreateTempSubdirectory().FullName
        Try
            Environment.CurrentDirectory = empty
            Assert.Null(AP_Oracle.OraCommand())
            Assert.Null(AP_Oracle.OraParameter())
            Assert.Null(AP_Oracle.OraDbType())
            ' OraConnection must throw here, while the other three return Nothing.
            Assert.ThrowsAny(Of Exception)(Sub() AP_Oracle.OraConnection("Data Source=db"))
        Finally
            Environment.CurrentDirectory = before
            Directory.Delete(empty)
        End Try
    End Sub

End Class

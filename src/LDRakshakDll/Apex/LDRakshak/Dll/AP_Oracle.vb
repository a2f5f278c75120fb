' Loads the Oracle data provider assembly at run time and creates its connection, command, bulk
' copy and parameter objects by type name, so the provider is not referenced at compile time. Each
' factory calls Oralibrary first, then builds the object by reflection and returns it as a
' late-bound Object.
Imports System.ComponentModel.Design
Imports System.IO
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Reflection.Emit

Namespace LDRakshakDll.Apex.LDRakshak.Dll
Public Class AP_Oracle
    ''' <summary>
    ''' Tries the EmbeddedData relative path, then the current directory, then EmbeddedData under
    ''' the current directory, moving on only when a load throws.
    ''' </summary>
    Private Shared Function Oralibrary() As Assembly
        Try
            Return Assembly.LoadFrom("EmbeddedData\Oracle.DataAccess.dll")
        Catch ex As Exception
            Try
                Dim Oralibrarypath As String = IO.Path.Combine(Environment.CurrentDirectory, "Oracle.DataAccess.dll")
                Return Assembly.LoadFrom(Oralibrarypath)
            Catch ex2 As Exception
                Try
                    Dim Oralibrarypath2 As String = IO.Path.Combine(Environment.CurrentDirectory, "EmbeddedData\Oracle.DataAccess.dll")
                    Return Assembly.LoadFrom(Oralibrarypath2)
                Catch ex3 As Exception
                    ' When every load fails, the executing assembly is returned instead of an
                    ' exception.
                    Return Assembly.GetExecutingAssembly()
                End Try
            End Try
        End Try
    End Function
    
    
    'Create an OraConnection Dynamically
    Public Shared Function OraConnection(ConnectionString As String)

        Dim ora As Assembly = Oralibrary()

        Dim oraClass As String = "Oracle.DataAccess.Client.OracleConnection"


        ' The True argument makes the type-name match case-insensitive.
        Dim Con = ora.CreateInstance(oraClass, True)

        ' This property is set by late binding, resolved at run time.
        Con.ConnectionString = ConnectionString

        Return Con

    End Function
    'Create an OraCommand Dynamically
    Public Shared Function OraCommand()

        Dim ora As Assembly = Oralibrary()

        Dim oraClass As String = "Oracle.DataAccess.Client.OracleCommand"


        Dim cmd = ora.CreateInstance(oraClass, True)

        Return cmd

    End Function
    'Create an OraBulkCopy Dynamically
    Public Shared Function OraBulkCopy(ConnectionString As String)

        Dim ora As Assembly = Oralibrary()

        Dim oraClass As String = "Oracle.DataAccess.Client.OracleBulkCopy"


        Dim type As Type = ora.[GetType](oraClass)


        ' The single-element array selects the constructor that takes a connection string.
        Dim actualOb = Activator.CreateInstance(type, New Object() {ConnectionString})

        Return actualOb

    End Function
    'Create an OraDbType Dynamically
    Public Shared Function OraDbType()
        Dim ora As Assembly = Oralibrary()
        Dim oraClass As String = "Oracle.DataAccess.Client.OracleDbType"
        ' This returns the enum Type itself, not a value of it.
        Dim enumType As Type = ora.[GetType](oraClass)
        Return enumType
    End Function
    'Create an Ora Parameters Dynamically
    Public Shared Function OraParameter()
        Dim ora As Assembly = Oralibrary()
        Dim oraClass As String = "Oracle.DataAccess.Client.OracleParameter"
        Dim param = ora.CreateInstance(oraClass, True)
        Return param
    End Function
End Class

End Namespace

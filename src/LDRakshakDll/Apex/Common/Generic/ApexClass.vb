Namespace LDRakshakDll.Apex.Common.Generic

    ''' <summary>
    ''' Base of the back-office request classes: checks a request before it runs and runs queries
    ''' on the back-office database with the caller's credentials.
    ''' </summary>
    Public Class ApexClass

        ''' <summary>
        ''' Holds the reason the last ValidateRequest refused a request.
        ''' </summary>
        Public RequestErrorMessage As String = String.Empty

        ''' <summary>
        ''' Refuses a request whose login id, password or data string is empty.
        ''' </summary>
        Protected Function ValidateRequest(ByVal LoginId As String, ByVal Password As String, ByVal DataString As String, ByVal Directory As String, ByVal CalledFrom As String, ByVal BranchCode As String, ByVal ComputerName As String) As Boolean
            If String.IsNullOrEmpty(LoginId) Then
                RequestErrorMessage = "Login id is empty."
            ElseIf String.IsNullOrEmpty(Password) Then
                RequestErrorMessage = "Password is empty."
            ElseIf String.IsNullOrEmpty(DataString) Then
                RequestErrorMessage = "Data string is empty."
            Else
                RequestErrorMessage = String.Empty
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Runs Query on the server and database of the BackOfficeConnection setting, logged in
        ''' with LoginId and Password. It does not throw: ErrorMessage holds the success text, or
        ''' the failure text followed by the exception's message.
        ''' </summary>
        Protected Function GetData(ByVal Query As String, ByVal LoginId As String, ByVal Password As String, ByVal Hash As String, ByRef ErrorMessage As String) As DataTable
            Dim Result As DataTable = New DataTable()
            Try
                Dim Builder As New SqlClient.SqlConnectionStringBuilder(Resources.Settings.BackOfficeConnection)
                Builder.UserID = LoginId
                Builder.Password = Password
                Using Adapter As New SqlClient.SqlDataAdapter(Query, Builder.ConnectionString)
                    Adapter.Fill(Result)
                End Using
                ErrorMessage = Resources.ResourceStrings.GetString(1031)
            Catch ex As Exception
                ErrorMessage = Resources.ResourceStrings.GetString(1036) & ex.Message
            End Try
            Return Result
        End Function

    End Class

End Namespace

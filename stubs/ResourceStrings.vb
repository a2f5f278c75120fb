' Stand-in for the library's table of hidden strings and numbers, which is not part of these
' sources: every lookup gives an empty string or zero, so that the code runs without it.
Option Strict On
Option Explicit On

Namespace Resources
    Friend Module ResourceStrings
        Friend Function GetString(ByVal id As Integer) As String
            Return String.Empty
        End Function
    End Module

    Friend Module ConstantLookup
        Friend Function GetInt32(ByVal id As Integer) As Integer
            Return 0
        End Function

        Friend Function GetDouble(ByVal id As Integer) As Double
            Return 0
        End Function
    End Module
End Namespace

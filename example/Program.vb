Imports LDRakshakDll.Apex.LDRakshak.Dll

Module Program

    Sub Main()
        Dim bill As New ClientExchangeBill()
        Dim day As New Date(2026, 12, 15)
        ' ClientBill is wrapped in Try so that an exception is printed and the run still reaches
        ' ClientBillMobile and the AP_Oracle lines; ClientBillMobile has no such guard.
        Try
            Show("ClientBill", bill.ClientBill("user", "secret", "data", day, "", "", "", "C1", "NSE", 0, Environment.MachineName))
        Catch ex As Exception
            Console.WriteLine("ClientBill threw: " & ex.Message)
        End Try
        ' The message is printed after each call so the text that call left behind can be seen.
        Console.WriteLine("ClientExchBillErrorMessage: " & bill.ClientExchBillErrorMessage)
        Dim mode As Integer
        Show("ClientBillMobile", bill.ClientBillMobile("user", "secret", "data", day, "", "", "", "C1", "NSE", 0, Environment.MachineName, mode))
        Console.WriteLine("ClientExchBillErrorMessage: " & bill.ClientExchBillErrorMessage)

        ' Each AP_Oracle result is turned into text with ToString, so a call that returns Nothing
        ' would throw here instead of printing.
        Console.WriteLine("OraConnection: " & AP_Oracle.OraConnection("Data Source=orcl").ToString())
        Console.WriteLine("OraCommand: " & AP_Oracle.OraCommand().ToString())
        Console.WriteLine("OraBulkCopy: " & AP_Oracle.OraBulkCopy("Data Source=orcl").ToString())
        Console.WriteLine("OraParameter: " & AP_Oracle.OraParameter().ToString())
        Console.WriteLine("OraDbType: " & AP_Oracle.OraDbType().ToString())
    End Sub

    Private Sub Show(ByVal job As String, ByVal table As DataTable)
        ' A Nothing table is reported as "no table", because reading Rows or Columns on it would
        ' throw.
        If table Is Nothing Then
            Console.WriteLine(job & ": no table")
        Else
            Console.WriteLine(job & ": " & table.Rows.Count & " rows, " & table.Columns.Count & " columns")
        End If
    End Sub

End Module

Imports LDRakshakDll.Apex.LDRakshak.Dll
Imports Xunit

Public Class ClientExchangeBillTests

    <Fact>
    Public Sub ClientBillRefusesAnEmptyPassword()
        Dim bill As New ClientExchangeBill()
        ' Only the password is empty, so the result must be Nothing and the message must name the
        ' password.
        Dim table = bill.ClientBill("user", "", "data", New Date(2026, 12, 15), "", "", "", "C1", "NSE", 0, "pc")
        Assert.Null(table)
        Assert.Equal("Password is empty.", bill.ClientExchBillErrorMessage)
    End Sub

End Class

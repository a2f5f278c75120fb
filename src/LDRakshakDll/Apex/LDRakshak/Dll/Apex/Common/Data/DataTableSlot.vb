Namespace LDRakshakDll.Apex.LDRakshak.Dll.Apex.Common.Data

    ''' <summary>
    ''' The table a call returns when it has none to give: it holds no table.
    ''' </summary>
    Public NotInheritable Class DataTableSlot
        Public Shared ReadOnly Value As DataTable = Nothing
    End Class

End Namespace

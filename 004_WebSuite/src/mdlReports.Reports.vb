' Report field names shown to the user (report viewer filters, report center field lists).
Partial Public Module mdlReports

    ''' <summary>
    ''' The caption a user sees for a report field "{Table.Field}": its custom label when the
    ''' field has one, else pDefault, else the bare field name.
    ''' </summary>
    Public Function gf_GetReportFieldEasyName(ByVal pField As String, ByVal pDefault As String) As String
        Dim ls_Parts() As String = (pField & "").Trim("{"c, "}"c, " "c).Split("."c)
        Dim ls_Field As String = ls_Parts(ls_Parts.Length - 1)
        Dim ls_Table As String = If(ls_Parts.Length > 1, ls_Parts(0), "")
        Dim ls_Caption As String = gf_GetSingleCustomLabelSetting(ls_Table, ls_Field, "cFieldCaption", "")
        If ls_Caption <> "" Then Return ls_Caption
        If pDefault & "" <> "" Then Return pDefault
        Return ls_Field
    End Function
End Module

' Supplies the weekly entry grid's column layout and the handler that moves the selected week back
' by seven days. DefineDataTable adds untyped columns to dtNew: six row-level columns, then eight
' per day with suffixes 0 to 6. The previous-week click reads the date from the day, month and
' year dropdowns, shifts it, writes it back and then calls fp_Refresh.
Imports System.Data.SqlClient
Imports System.Math
Imports Microsoft.VisualBasic
Imports Jayrock.Json
Imports System.Web
Imports System.Web.Script.Serialization
Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Columns added without a type default to String. A second call on the same table throws,
    ''' because column names must be unique.
    ''' </summary>
    Private Sub DefineDataTable()
        dtNew.Columns.Add("ProjectID")
        dtNew.Columns.Add("ProjectName")
        dtNew.Columns.Add("ExpID")
        dtNew.Columns.Add("ELDescription")
        dtNew.Columns.Add("RowTotal")
        dtNew.Columns.Add("RowTotalCost")

        'Add Monday
        dtNew.Columns.Add("H0")
        dtNew.Columns.Add("A0")
        dtNew.Columns.Add("ELID0")
        dtNew.Columns.Add("ELBillable0")
        dtNew.Columns.Add("ELBilled0")
        dtNew.Columns.Add("ELPosted0")
        dtNew.Columns.Add("ELMemo0")
        dtNew.Columns.Add("ELMoreOptions0")
        'Add Tuesday 
        dtNew.Columns.Add("H1")
        dtNew.Columns.Add("A1")
        dtNew.Columns.Add("ELID1")
        dtNew.Columns.Add("ELBillable1")
        dtNew.Columns.Add("ELBilled1")
        dtNew.Columns.Add("ELPosted1")
        dtNew.Columns.Add("ELMemo1")
        dtNew.Columns.Add("ELMoreOptions1")
        'Add Wednesday 
        dtNew.Columns.Add("H2")
        dtNew.Columns.Add("A2")
        dtNew.Columns.Add("ELID2")
        dtNew.Columns.Add("ELBillable2")
        dtNew.Columns.Add("ELBilled2")
        dtNew.Columns.Add("ELPosted2")
        dtNew.Columns.Add("ELMemo2")
        dtNew.Columns.Add("ELMoreOptions2")
        'Add Thursday 
        dtNew.Columns.Add("H3")
        dtNew.Columns.Add("A3")
        dtNew.Columns.Add("ELID3")
        dtNew.Columns.Add("ELBillable3")
        dtNew.Columns.Add("ELBilled3")
        dtNew.Columns.Add("ELPosted3")
        dtNew.Columns.Add("ELMemo3")
        dtNew.Columns.Add("ELMoreOptions3")
        'Add Friday 
        dtNew.Columns.Add("H4")
        dtNew.Columns.Add("A4")
        dtNew.Columns.Add("ELID4")
        dtNew.Columns.Add("ELBillable4")
        dtNew.Columns.Add("ELBilled4")
        dtNew.Columns.Add("ELPosted4")
        dtNew.Columns.Add("ELMemo4")
        dtNew.Columns.Add("ELMoreOptions4")
        'Add Saturday 
        dtNew.Columns.Add("H5")
        dtNew.Columns.Add("A5")
        dtNew.Columns.Add("ELID5")
        dtNew.Columns.Add("ELBillable5")
        dtNew.Columns.Add("ELBilled5")
        dtNew.Columns.Add("ELPosted5")
        dtNew.Columns.Add("ELMemo5")
        dtNew.Columns.Add("ELMoreOptions5")
        'Add Sunday 
        dtNew.Columns.Add("H6")
        dtNew.Columns.Add("A6")
        dtNew.Columns.Add("ELID6")
        dtNew.Columns.Add("ELBillable6")
        dtNew.Columns.Add("ELBilled6")
        dtNew.Columns.Add("ELPosted6")
        dtNew.Columns.Add("ELMemo6")
        dtNew.Columns.Add("ELMoreOptions6")
    End Sub

    ''' <summary>
    ''' Only delegates, so the week shift can also be called without a click event.
    ''' </summary>
    Protected Sub cmdPrevious_Click(sender As Object, e As ImageClickEventArgs) Handles cmdPrevious.Click
        Call fp_PreviousWeek()
    End Sub
#Region "Previous Week"

    Private Sub fp_PreviousWeek()
        Dim rsDate As Date
        Dim sStartDate As String

        sStartDate = mdlGProc.gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        ' Seven days back can cross a month or year boundary: day 3 of January becomes day 27 of
        ' December of the previous year.
        rsDate = DateAdd(DateInterval.Day, -7, DateValue(sStartDate))

        ' The shifted year may be missing from the year list, and setting SelectedValue to an
        ' absent value throws, so the year is added first.
        If ddYear.Items.FindByValue(Year(rsDate).ToString()) Is Nothing Then
            ddYear.Items.Add(rsDate.Year)
        End If
        ' Day and month values are written without leading zeros, so the dropdown item values must
        ' use the same format.
        ddDay.SelectedValue = CStr(Day(rsDate))
        ddMonth.SelectedValue = CStr(Month(rsDate))
        ddYear.SelectedValue = CStr(Year(rsDate))

        ' Runs only after all three dropdowns hold the new date.
        Call fp_Refresh()
    End Sub
#End Region

End Class

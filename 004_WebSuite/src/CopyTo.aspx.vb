' Copies one employee's security settings and EmpNSS value to another employee from a popup
' window. Page_Load first rejects a request whose session ID does not match the stored one. It
' then rebuilds the Session("EmpCloneData") employee list that the client-side GetItems lookup
' reads by that key, and wires the pickers and cancel buttons. Both save controls call
' fp_CreateClone, which reads the source's SecurityTable rows, merges them into an in-memory copy
' of the whole table under the target's ID, writes the changes back, and then copies EmpNSS. All
' database work goes through the connection held in Session("cnGlobal").
Imports System.Data
Imports System.Math
Imports System.Web.UI.WebControls

Public Class CopyTo
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Kept at class level so the Finally in fp_CreateClone can close the reader if an exception
    ''' leaves it open.
    ''' </summary>
    Dim dr As OleDb.OleDbDataReader

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Session("ID") is expected to hold this session's ID from an earlier step. A missing or
        ' different value writes the expiry message, and Response.End stops the request here, so
        ' nothing below runs.
        If Session("ID") <> Me.Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Runs on every request, postbacks included, so the lookup list in session is rebuilt each
        ' time.
        fp_PopulateCopyTo()

        Me.cmbCancel.Attributes.Add("onclick", "javascript:window.close()")
        Me.lnkCancel.Attributes.Add("onclick", "javascript:window.close()")

        Me.imgList1.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        Me.imgList1.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ' The list popup is told through reqtextbxName which textbox to fill; imgLst2 below does
        ' the same for the target box.
        Me.imgList1.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtEmpClone&EmpMNGR=True&status=1&CRul=False&flts=True','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")

        Me.imgLst2.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtCloneID&EmpMNGR=True&status=1&CRul=False&flts=True','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")

        ' 'EmpCloneData' is the session key of the list built by fp_PopulateCopyTo.
        Me.txtEmpClone.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'EmpCloneData',true)")
        Me.txtEmpClone.Attributes.Add("autocomplete", "off")
        Me.txtEmpClone.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpClone')")

        Me.txtCloneID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'EmpCloneData',true)")
        Me.txtCloneID.Attributes.Add("autocomplete", "off")
        Me.txtCloneID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtCloneID')")

    End Sub

    ''' <summary>
    ''' The image button and the lnkSave link both run the same clone routine.
    ''' </summary>
    Private Sub cmbSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbSave.Click
        Call fp_CreateClone()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call fp_CreateClone()
    End Sub

    Private Sub fp_CreateClone()
        Dim strOld As String = String.Empty
        Dim strNew As String = String.Empty
        Dim cmdSelect As New OleDb.OleDbCommand
        Dim strNNS As String = String.Empty

        ' txtEmpClone holds the source employee and txtCloneID the target. Copying an employee
        ' onto itself is refused and the target box is cleared.
        If Me.txtEmpClone.Text.Trim = Me.txtCloneID.Text.Trim Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(CopyTo), "Alert Message", "<script language=Javascript> alert('Status: Please enter valid EmployeeID.') </script>")
            Me.txtCloneID.Text = ""
            Exit Sub
        End If
        Try
            ' The target ID is later quoted inside a DataTable.Select filter, where an apostrophe
            ' would break the expression. IDs containing a period or left blank are refused as
            ' well.
            If (InStr(Me.txtCloneID.Text, "'") > 0) Or (InStr(Me.txtCloneID.Text, ".") > 0) Or Me.txtCloneID.Text.Trim = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(CopyTo), "Alert Message", "<script language=Javascript> alert('Status: Please enter valid EmployeeID.') </script>")
                Exit Sub
            End If
            Dim strArr As String
            Dim dap As OleDb.OleDbDataAdapter
            Dim dt As DataTable
            Dim cmdBulder As OleDb.OleDbCommandBuilder
            Dim drNew As DataRow
            Dim cnNew As New OleDb.OleDbConnection
            Dim drsNew() As DataRow
            cmdSelect.Connection = CType(Session("cnGlobal"), OleDb.OleDbConnection)

            Dim tempEmp As String = Me.txtEmpClone.Text
            strArr = "SELECT SecurityTable.* FROM SecurityTable WHERE EmployeeID=?;"
            cmdSelect.CommandText = strArr
            cmdSelect.Parameters.AddWithValue("@EmployeeID", tempEmp)
            strArr = String.Empty
            ' Reader over the source employee's rows; it stays open through the loop below.
            dr = cmdSelect.ExecuteReader

            strArr = "SELECT SecurityTable.* FROM SecurityTable"
            dap = New OleDb.OleDbDataAdapter(strArr, CType(Session("CnGlobal"), OleDb.OleDbConnection))
            dt = New DataTable
            ' The command builder derives the insert and update commands that dap.Update needs
            ' from this unfiltered SELECT.
            cmdBulder = New OleDb.OleDbCommandBuilder(dap)

            dap.Fill(dt)


            While dr.Read()
                ' Looks for the target's row for the same module; for example, ModuleID 3 and
                ' target E2 give the filter ModuleID=3 and EmployeeID='E2'.
                drsNew = dt.Select("ModuleID=" & dr("ModuleId") & " and EmployeeID='" & Me.txtCloneID.Text.Trim & "'")

                If drsNew.Length > 0 Then

                    ' For module 0 the target keeps its own text before the first '|' and takes
                    ' the source's text from that '|' onward, so target "A|x" and source "B|y|z"
                    ' give "A|y|z". A non-empty value with no '|' makes Substring or Remove throw,
                    ' which ends in the failure alert.
                    If drsNew(0)("ModuleID") = 0 Then  'GL Entry
                        If drsNew(0)("Settings") <> "" Then
                            strOld = drsNew(0)("Settings").Substring(0, drsNew(0)("Settings").IndexOf("|"))
                        End If
                        If dr("Settings") <> "" Then
                            strNew = CType(dr("Settings"), String)
                            strNew = strNew.Remove(0, strNew.IndexOf("|"))
                        End If

                        drsNew(0)("Settings") = strOld & strNew

                    Else
                        ' Other modules take the source settings unchanged.
                        drsNew(0)("Settings") = dr("Settings")


                    End If
                Else

                    drNew = dt.NewRow
                    ' Columns are set by position, so this relies on SecurityTable's column order
                    ' being ModuleID, EmployeeID, Settings.
                    drNew(0) = dr("ModuleID")
                    drNew(1) = Me.txtCloneID.Text.Trim
                    drNew(2) = dr("Settings")
                    dt.Rows.Add(drNew)
                End If

            End While
            dr.Close()

            ' Writes both changed and newly added rows in one call. From here on the security copy
            ' is saved even if the EmpNSS steps below fail.
            dap.Update(dt)

            '' Copy NNS from one empid to another
            Dim strEmpNss As String = "select  EmpNSS from Employee where EmployeeID=?;"
            Try
                If strEmpNss <> "" Then
                    Dim cmdNss As OleDb.OleDbCommand = New OleDb.OleDbCommand(strEmpNss, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                    cmdNss.Parameters.AddWithValue("@EmployeeID", Me.txtEmpClone.Text.ToUpper)
                    ' Appending "" turns a missing or null result into an empty string, so a
                    ' source without EmpNSS leaves the target's EmpNSS empty.
                    strNNS = cmdNss.ExecuteScalar() & ""
                End If
            Catch ex As Exception
                ' Rethrown to the outer Catch, which shows the failure alert.
                Throw
            End Try

            strEmpNss = "UPDATE Employee SET EmpNSS=? where EmployeeID=?;"
            Try
                If strEmpNss <> "" Then
                    Dim cmdNss As OleDb.OleDbCommand = New OleDb.OleDbCommand(strEmpNss, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                    cmdNss.Parameters.AddWithValue("@EmpNSS", If(strNNS, String.Empty))
                    cmdNss.Parameters.AddWithValue("@EmployeeID", Me.txtCloneID.Text.ToUpper)
                    cmdNss.ExecuteNonQuery()
                End If
            Catch ex As Exception
                Throw
            End Try
            Exit Sub
        Catch ex As Exception
            ' Any failure in the copy ends here as a generic alert; the exception text is not
            ' shown.
            Page.ClientScript.RegisterClientScriptBlock(GetType(CopyTo), "Alert Message", "<script language=Javascript> alert('Status: The copy could not be completed.') </script>")
            Exit Sub
        Finally
            ' Closes the reader when an exception left it open partway through the loop.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Re-adds the hover and lookup attributes for imgList1 and txtEmpClone just before rendering.
    ''' The target box and the other buttons keep only what Page_Load set.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        Me.imgList1.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        Me.imgList1.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        Me.txtEmpClone.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'EmpCloneData',true)")
        Me.txtEmpClone.Attributes.Add("autocomplete", "off")
        Me.txtEmpClone.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpClone')")
    End Sub

    Protected Sub lnkSave_Click1(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click
        Call fp_CreateClone()
    End Sub

    Private Sub fp_PopulateCopyTo()
        Dim strSQL As String
        ' The provider setting picks the concatenation syntax: + with coalesce for SQL, &
        ' otherwise. Each ID reads like "E1 |. Smith |. Ann".
        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                strSQL = "SELECT EmployeeID, EmployeeID + ' |. ' + coalesce(EmpLName,'')  + ' |. ' + coalesce(EmpFName,'') as ID "
            Case Else
                strSQL = "SELECT EmployeeID, EmployeeID & ' |. ' & EmpLName  & ' |. ' & EmpFName as ID "
        End Select

        ' Employees whose IsSub is -1 are left out of the list.
        strSQL = strSQL & " FROM Employee WHERE IsSub <>-1  "
        ' The row limit passed here comes from Session("MaximumRecords").
        Session("EmpCloneData") = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), strSQL, 0, 10, CType(Session("MaximumRecords"), Integer), True)
        Exit Sub
    End Sub

End Class

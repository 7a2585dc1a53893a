Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

' Approver of a submitted entry, as chosen on the submit form (client, project or employee manager).
Partial Public Module mdlGProc

    ''' <summary>Approver of an entry on a project: the manager the page's rbClientmanager / rbProjManager / rbEmpManager choice names.</summary>
    Public Function gp_GetSubmitToID(ByVal pPage As Page, ByVal pProjectID As String, ByVal pEmployeeID As String) As String
        Return lf_SubmitTo(pPage, pProjectID, "", If(pEmployeeID & "" = "", HttpContext.Current.Session("gs_UserID") & "", pEmployeeID))
    End Function

    ''' <summary>The same for a purchase order (its client given).</summary>
    Public Function gp_GetSubmitToID_PO(ByVal pPage As Page, ByVal pProjectID As String, ByVal pClientID As String) As String
        Return lf_SubmitTo(pPage, pProjectID, pClientID, HttpContext.Current.Session("gs_UserID") & "")
    End Function

    ''' <summary>The same for a vendor bill (the employee manager is the vendor's).</summary>
    Public Function gp_GetSubmitToID_VB(ByVal pPage As Page, ByVal pProjectID As String, ByVal pVendorID As String) As String
        Return lf_SubmitTo(pPage, pProjectID, "", pVendorID)
    End Function

    Private Function lf_SubmitTo(ByVal pPage As Page, ByVal pProjectID As String, ByVal pClientID As String, ByVal pEmployeeID As String) As String
        Dim sql As String, id As String
        If lf_IsChecked(pPage, "rbClientmanager") Then
            If pClientID & "" <> "" Then
                sql = "SELECT EmployeeID FROM Client WHERE ClientID = ?" : id = pClientID
            Else
                sql = "SELECT Client.EmployeeID FROM Client INNER JOIN Project ON Client.ClientID = Project.ClientID WHERE Project.ProjectID = ?" : id = pProjectID
            End If
        ElseIf lf_IsChecked(pPage, "rbEmpManager") Then
            sql = "SELECT EmpManager FROM Employee WHERE EmployeeID = ?" : id = pEmployeeID
        Else
            sql = "SELECT EmployeeID FROM Project WHERE ProjectID = ?" : id = pProjectID
        End If
        Using cmd As New OleDbCommand(sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            cmd.Parameters.AddWithValue("@ID", (id & "").Trim)
            Return (cmd.ExecuteScalar & "").Trim.ToUpper
        End Using
    End Function

    Private Function lf_IsChecked(ByVal pPage As Page, ByVal pName As String) As Boolean
        Dim rb As RadioButton = If(pPage Is Nothing, Nothing, TryCast(pPage.FindControl(pName), RadioButton))
        Return rb IsNot Nothing AndAlso rb.Checked
    End Function
End Module

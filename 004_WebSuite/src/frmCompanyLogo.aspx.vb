' Serves the company logo image: it reads the CompanyLogo column from the first Company row
' through the session's shared OleDb connection and writes the raw bytes to the response as JPEG.
' If no row is returned, the column is null, or any step throws, the empty Catch ends the request
' with nothing written.
Option Explicit On
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Public Class frmCompanyLogo
    Inherits System.Web.UI.Page

#Region " Page Events "
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        fp_GetData()
    End Sub
#End Region

#Region " Custom Methods "
    Private Sub fp_GetData()
        Dim vSQL As String = "SELECT CompanyLogo FROM Company;"
        Try
            Dim vDT As DataTable
            vDT = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), vSQL, 0, 0, 100, True)
            If IsNothing(vDT) = False AndAlso vDT.Rows.Count > 0 AndAlso IsDBNull(vDT.Rows(0)("CompanyLogo")) = False Then
                Dim bytPict As Byte() = CType(vDT.Rows(0)("CompanyLogo"), Byte())
                'convert byte array to memory stream
                Dim vMS As New MemoryStream(bytPict)

                ' Decoding the bytes makes bytes that are not an image throw before any response
                ' header or content is set; the decoded image is then discarded.
                Dim vImage As Image = Image.FromStream(vMS)
                vImage.Dispose()
                Response.Buffer = True
                Response.ContentType = "Image/JPEG"
                Response.BinaryWrite(bytPict)
                vMS.Close()

            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class

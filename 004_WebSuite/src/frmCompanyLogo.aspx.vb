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

                Dim vImage As Image = Image.FromStream(vMS)
                'convert memory stream to bitmap
                Dim vLogo As Image = ff_ShrinkLogoImage(vImage, 96, 96)
                vImage.Dispose()
                vLogo.Dispose()
                Response.Buffer = True
                Response.ContentType = "Image/JPEG"
                Response.BinaryWrite(bytPict)
                vMS.Close()

            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Function ff_ShrinkLogoImage(ByVal pImgSource As Image, ByVal pImgWidth As Integer, ByVal pImgHeight As Integer) As Image
        Dim vImgDestWidth As Integer = pImgWidth
        Dim vImgDestHeight As Integer = pImgHeight
        Dim vImgSourceWidth As Integer = pImgSource.Width
        Dim vImgSourceHeight As Integer = pImgSource.Height
        Dim vDestX As Integer = 0
        Dim vDestY As Integer = 0
        Dim vSourceX As Integer = 0
        Dim vSourceY As Integer = 0


        Dim bmTrg As New Bitmap(pImgWidth, pImgHeight, PixelFormat.Format24bppRgb)
        bmTrg.SetResolution(CSng(pImgWidth), CSng(pImgHeight))
        Dim grDst As Graphics = Graphics.FromImage(bmTrg)
        grDst.Clear(Color.White)
        grDst.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        grDst.DrawImage(pImgSource, New Rectangle(vSourceX, vSourceY, vImgDestWidth, vImgDestHeight), New Rectangle(vDestX, vDestY, vImgSourceWidth, vImgSourceHeight), GraphicsUnit.Pixel)
        grDst.Dispose()
        Return bmTrg
    End Function
#End Region

End Class

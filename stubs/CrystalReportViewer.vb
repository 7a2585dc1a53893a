' Stand-in for the Crystal Reports web viewer (CrystalDecisions.Web.CrystalReportViewer) and its event
' arguments, with only the members the program calls. It renders its report (a ReportDocument of
' stubs/CrystalReports.vb) as a plain HTML table.
Imports System.Web.UI
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace Global.CrystalDecisions.Web

    Public Class CrystalReportViewer
        Inherits System.Web.UI.WebControls.WebControl

        Public Property ReportSource As Object
        Public Property ParameterFieldInfo As New ParameterFields
        Public Property ReuseParameterValuesOnRefresh As Boolean
        Public Property HasToggleParameterPanelButton As Boolean = True

        Public Event Navigate(ByVal source As Object, ByVal e As NavigateEventArgs)
        Public Event ReportPartBookmarkNavigation(ByVal source As Object, ByVal e As ReportPartBookmarkNavigationEventArgs)
        Public Event ReportRefresh(ByVal source As Object, ByVal e As ViewerEventArgs)
        Public Event Search(ByVal source As Object, ByVal e As SearchEventArgs)
        Public Event ViewZoom(ByVal source As Object, ByVal e As ZoomEventArgs)

        Public Sub RefreshReport()
            RaiseEvent ReportRefresh(Me, New ViewerEventArgs)
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Dim report = TryCast(ReportSource, ReportDocument)
            ' A ReportSource that is not a ReportDocument, such as a report file path, renders
            ' nothing here, whereas Crystal's viewer loads and shows it.
            If report Is Nothing Then Return
            writer.Write("<div id=""" & ClientID & """>" & report.ToHtml() & "</div>")
        End Sub
    End Class

    Public Class ViewerEventArgs
        Inherits EventArgs
    End Class

    Public Class NavigateEventArgs
        Inherits ViewerEventArgs
    End Class

    Public Class ReportPartBookmarkNavigationEventArgs
        Inherits ViewerEventArgs
    End Class

    Public Class SearchEventArgs
        Inherits ViewerEventArgs
    End Class

    Public Class ZoomEventArgs
        Inherits ViewerEventArgs
    End Class

End Namespace

' Month, day and year drop-downs combined into one Date. Page_Init refills the lists on every
' request, so they exist before posted choices are applied, and it selects today only on a first
' load so a postback keeps the user's choice. PDate passes the three selected values, in day,
' month, year order, to gf_ConvertDateToString and then CDate.
Imports System.Web.UI.WebControls
Imports WebSuite

Namespace Global
    ''' <summary>Date picker of month, day and year lists (pages read and set it through PDate).</summary>
    Partial Public Class DateControl
        Inherits System.Web.UI.UserControl

        Protected WithEvents ddMonth2 As DropDownList
        Protected WithEvents ddDay2 As DropDownList
        Protected WithEvents ddYear2 As DropDownList

        Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
            For i As Integer = 1 To 12
                ddMonth2.Items.Add(New ListItem(i.ToString, i.ToString))
            Next
            For i As Integer = 1 To 31
                ddDay2.Items.Add(New ListItem(i.ToString, i.ToString))
            Next
            ' Years run from 1970 to ten years past the current year. Setting PDate to a year
            ' outside that range throws, because a DropDownList rejects a SelectedValue that is
            ' not in its items.
            For i As Integer = 1970 To Today.Year + 10
                ddYear2.Items.Add(New ListItem(i.ToString, i.ToString))
            Next
            gp_SetDDmonthDDdayLocation(ddMonth2, ddDay2)
            If Not IsPostBack Then PDate = Today
        End Sub

        ''' <summary>The chosen date; a day past the month's end gives the month's last day.</summary>
        Public Property PDate As Date
            Get
                Return CDate(gf_ConvertDateToString(ddDay2.SelectedValue, ddMonth2.SelectedValue, ddYear2.SelectedValue))
            End Get
            Set(ByVal value As Date)
                ' Each part is matched by its plain number text, such as "7" rather than "07",
                ' which is the form the lists were filled with.
                ddMonth2.SelectedValue = value.Month.ToString
                ddDay2.SelectedValue = value.Day.ToString
                ddYear2.SelectedValue = value.Year.ToString
            End Set
        End Property
    End Class
End Namespace

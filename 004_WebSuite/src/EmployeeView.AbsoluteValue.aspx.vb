Partial Public Class Employee_EmployeeView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The rate and amount boxes' text as a number without its sign (the save path stores "-25.5"
    ''' as 25.5); text that is not a number throws, as the save path expects.
    ''' </summary>
    Private Shared Function Abs(ByVal pText As String) As Decimal
        Return Math.Abs(CDec(pText))
    End Function
End Class

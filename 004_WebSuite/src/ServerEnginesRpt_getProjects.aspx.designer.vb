Option Strict On
Option Explicit On


Partial Public Class ServerEnginesRpt_getProjects
End Class

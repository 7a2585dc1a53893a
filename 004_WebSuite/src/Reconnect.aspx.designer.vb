Option Strict On
Option Explicit On


Partial Public Class Reconnect
End Class

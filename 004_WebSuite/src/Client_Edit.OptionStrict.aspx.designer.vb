Option Strict On
Option Explicit On


Partial Public Class Client_Edit

End Class

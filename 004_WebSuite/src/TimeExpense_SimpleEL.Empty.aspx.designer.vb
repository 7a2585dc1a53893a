Option Strict On
Option Explicit On


Partial Public Class TimeExpense_SimpleEL

End Class

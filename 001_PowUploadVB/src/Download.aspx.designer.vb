Option Strict On
Option Explicit On

Partial Public Class Download
End Class

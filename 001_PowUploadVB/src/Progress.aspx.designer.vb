Option Strict On
Option Explicit On


Partial Public Class Progress
End Class

Option Strict On
Option Explicit On

Partial Public Class UcIdent_TraceFieldDashboard
End Class

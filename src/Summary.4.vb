Imports Melralin.SchedulerShared
Imports System.Data.SqlClient

Partial Public Class Summary
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard


#Region " Windows Form Designer generated code "

#End Region

End Class

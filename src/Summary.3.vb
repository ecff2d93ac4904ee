Imports swfrmStandard.swfrmStandard
Imports swWindowControls
Imports swinkcontrols
Imports System.Drawing.Printing
Imports dbHelper
Imports swgLobals
Imports Microsoft.Ink


Partial Public Class Summary
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard
#Region " Windows Form Designer generated code "

#End Region
End Class

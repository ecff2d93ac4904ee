Imports Microsoft.Ink
Imports Melralin.Solutions.globals

Namespace Global.melralin.solutions.inkcontrols

    ''' <summary>
    ''' A picture with ink drawn over it. On a tablet PC the ink is the picture's own; otherwise
    ''' it sits in an overlay attached to the picture (_InkOverlay).
    ''' </summary>
    Public Class swInkPicture
        Inherits InkPicture

        Public _InkOverlay As InkOverlay
        Public bExternalImage As Boolean
        Public Property ZColumnName As String
        Public Property ZTableName As String
        Public Property ZControlId As Integer
        Public Property MarginX As Integer
        Public Property MarginY As Integer

        Public Sub New()
            MyBase.New()
            If Not swglobals.gRunningOnTabletPC Then _InkOverlay = New InkOverlay(Me)
        End Sub

        ''' <summary>
        ''' The ink that holds the strokes: the overlay's, or the picture's own on a tablet PC.
        ''' </summary>
        Public Property ActiveInk As Ink
            Get
                If _InkOverlay Is Nothing Then Return Ink
                Return _InkOverlay.Ink
            End Get
            Set(ByVal value As Ink)
                If _InkOverlay Is Nothing Then Ink = value Else _InkOverlay.Ink = value
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' The picture with its strokes drawn over it, as one image of the picture's size.
        ''' </summary>
        Public Function GenerateCombinedImage2() As Image
            Dim bmp As New Bitmap(Image.Width, Image.Height)
            ' Screen resolution, as a new bitmap gets on Windows (libgdiplus leaves it at 0).
            bmp.SetResolution(96, 96)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                g.DrawImage(Image, 0, 0, Image.Width, Image.Height)
                Renderer.Draw(g, ActiveInk.Strokes)
            End Using
            Return bmp
        End Function

    End Class

End Namespace

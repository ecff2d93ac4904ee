Imports System.Data.SqlClient
Imports System.IO
Imports Melralin.Solutions.globals

Namespace Global.Melralin.Solutions.chirowrite.patient

    ''' <summary>
    ''' Shows a note that goes with an image: the visit's x-ray text.
    ''' </summary>
    Public Class AssociatedNote
        Inherits Form

        Public ReadOnly txtNote As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical}

        Public Sub New(ByVal NoteText As String)
            Text = "Associated Note"
            Size = New Size(500, 350)
            txtNote.Text = NoteText
            Controls.Add(txtNote)
        End Sub
    End Class

    ''' <summary>
    ''' A viewer of one of the patient's images, at the size of the window.
    ''' </summary>
    Public Class PatientImagesMockup
        Inherits Form

        Public ReadOnly picImage As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom}

        Public Sub New(ByVal PatientId As Integer, ByVal ImageId As String, ByVal Image As Image, ByVal NarrativePath As String, ByVal VisitId As Integer)
            Text = "Image " & ImageId & If(NarrativePath <> "", " (" & NarrativePath & ")", "")
            Size = New Size(700, 600)
            ' Its own 32-bit copy: the Travel Card disposes its thumbnails when it closes, and Mono
            ' draws nothing in a picture box that a 24-bit image covers whole.
            picImage.Image = New Bitmap(Image)
            Controls.Add(picImage)
        End Sub
    End Class

    ''' <summary>
    ''' The X-ray exchange file of a patient: images that the X-ray system leaves in the folder
    ''' gXrayExchangePath\patientId.
    ''' </summary>
    Public Class BiokinemetricsPatientInfoFile

        Private ReadOnly _patientId As Integer

        Public Sub New(ByVal PatientId As Integer)
            _patientId = PatientId
        End Sub

        ''' <summary>
        ''' Registers each image of the exchange folder in patient_images once, shown on the
        ''' summary when ShowOnSummary.
        ''' </summary>
        Public Sub ImportXray(ByVal ShowOnSummary As Boolean)
            Dim folder As String = gXrayExchangePath & "\" & _patientId.ToString
            If gXrayExchangePath = "" OrElse Not Directory.Exists(folder) Then Exit Sub
            For Each file As String In Directory.GetFiles(folder)
                swglobals.RegisterPatientImage(_patientId, folder & "\" & Path.GetFileName(file), "X-Ray " & Path.GetFileNameWithoutExtension(file), ShowOnSummary)
            Next
        End Sub
    End Class

End Namespace

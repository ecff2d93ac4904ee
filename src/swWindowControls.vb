Imports System.Data.SqlClient
Imports System.ComponentModel
Imports Melralin.Solutions.globals
Imports Melralin.Solutions.swdbhelper

Namespace Global.Melralin.Solutions.swWindowControls

    Public Class swPanel
        Inherits Panel
        Public Property ZColumnName As String
        Public Property ZPanelType As Integer
    End Class

    Public Class swLabel
        Inherits Label
        Public Property ZControlId As Integer
    End Class

    Public Class swButton
        Inherits Button
        Public Property ZControlId As Integer
    End Class

    Public Class swButtonGeneric
        Inherits Button
        Public Property ZControlId As Integer
    End Class

    ''' <summary>
    ''' swfrmStandard treats a box with ZIsKey as part of the row key. Its ZColumnName becomes a
    ''' query parameter, and its Text is passed through CInt when ZDataType is "Number". Boxes
    ''' without ZIsKey get their Text bound to the column.
    ''' </summary>
    Public Class swTextBox
        Inherits TextBox

        Public Enum ValidationModes
            None
            Data_Entry_Validation
        End Enum

        Public Enum RegularExpressionModes
            None
            strict_US_format
        End Enum

        Public Property ZColumnName As String
        Public Property ZTableName As String
        Public Property ZIsKey As Boolean
        Public Property ZDataType As String
        Public Property ZControlId As Integer
        Public Property ZNotesMiscKey As Boolean
        Public Property ZScreenPartId As Integer
        Public Property EnableSpellChecking As Boolean
        Public Property Z_Val_ValidationMode As ValidationModes
        Public Property Z_Val_ShowErrorIcon As Boolean
        Public Property Z_Val_Required As Boolean
        Public Property Z_Val_RegExPattern As RegularExpressionModes
        Public Property Z_Val_MaskEdit As String
        Public Property Z_Val_FieldReference As Object
        Public Property Z_Val_ValidText As String
    End Class

    Public Class swRichTextBox
        Inherits RichTextBox

        ''' <summary>
        ''' Mono's text layout notes in a shared table the fonts it finds kerning, and adds a font
        ''' a second time (throwing) when a line's first run changes while it is measured, as after
        ''' loading RTF into a hidden box; the table is made to take a font it already holds.
        ''' </summary>
        Shared Sub New()
            ' On Windows the internal Line type or its field is absent, so the ?. chain yields
            ' Nothing and nothing is replaced. On Mono the static table is swapped for a FontTable
            ' copy of its current entries.
            Dim table As Reflection.FieldInfo = GetType(TextBoxBase).Assembly.GetType("System.Windows.Forms.Line")?.GetField("kerning_fonts", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            If table IsNot Nothing Then table.SetValue(Nothing, New FontTable(CType(table.GetValue(Nothing), Hashtable)))
        End Sub

        Private Class FontTable
            Inherits Hashtable
            Public Sub New(ByVal fonts As Hashtable)
                MyBase.New(fonts)
            End Sub
            ''' <summary>
            ''' Hashtable.Add throws ArgumentException on a duplicate key. Assigning through the
            ''' indexer overwrites instead, so adding a font twice is harmless.
            ''' </summary>
            Public Overrides Sub Add(ByVal key As Object, ByVal value As Object)
                Me(key) = value
            End Sub
        End Class

        ''' <summary>
        ''' Setting Nothing empties the box, as it does on Windows (Mono's RichTextBox throws).
        ''' </summary>
        Public Shadows Property Rtf As String
            Get
                Return MyBase.Rtf
            End Get
            Set(ByVal value As String)
                ' Any non-Nothing value, including "", goes straight to the base property.
                If value Is Nothing Then Text = "" Else MyBase.Rtf = value
            End Set
        End Property

        ''' <summary>
        ''' Mono's box drops the formatting of RTF set before it was first shown when it makes its
        ''' window; the box's RTF is taken before and set again after.
        ''' </summary>
        Protected Overrides Sub CreateHandle()
            ' An empty box has no formatting to keep, so its RTF is read only when there is text.
            ' The read must come before the window exists and the write after, or the restored
            ' formatting would be lost again.
            Dim kept As String = If(TextLength > 0, MyBase.Rtf, Nothing)
            MyBase.CreateHandle()
            If kept IsNot Nothing Then MyBase.Rtf = kept
        End Sub
        ''' <summary>
        ''' swfrmStandard's ColumnOf does not list swRichTextBox, so that base class does not bind
        ''' these boxes to a column.
        ''' </summary>
        Public Property ZColumnName As String
        Public Property ZTableName As String
        Public Property ZIsKey As Boolean
        Public Property ZDataType As String
        Public Property ZControlId As Integer
    End Class

    Public Class swDateTimePicker
        Inherits DateTimePicker
        Public Property ZColumnName As String
        Public Property ZTableName As String
        Public Property ZIsKey As Boolean
        Public Property ZControlId As Integer
        ''' <summary>Set by screens that format the date themselves when the value changes.</summary>
        Public bSkipValueChangedFormating As Boolean
    End Class

    Public Class swCheckBox
        Inherits CheckBox

        Public Enum ColorChoices
            None
            Random
        End Enum

        Public Property ZColumnName As String
        Public Property ZTableName As String
        Public Property ZIsKey As Boolean
        Public Property ZControlId As Integer
        Public Property ZCheckedColor As ColorChoices
        Public Property ZDatabaseValue As String
        Public Property ZSaveValue As String
    End Class

    Public Class swRadioButton
        Inherits RadioButton
        Public Property ZColumnName As String
        Public Property ZTableName As String
        Public Property ZIsKey As Boolean
        Public Property ZControlId As Integer
        Public Property ZCheckedColor As swCheckBox.ColorChoices
        Public Property ZDatabaseValue As String
        Public Property ZSaveValue As String
        Public Property ZFamily As Integer
    End Class

    Public Class swComboBox
        Inherits ComboBox

        Public Property ZColumnName As String
        Public Property ZTableName As String
        Public Property ZIsKey As Boolean
        Public Property ZDataType As String
        Public Property ZControlId As Integer
        ''' <summary>
        ''' Selects the list LoadComboBox fills; only 4 is recognised.
        ''' </summary>
        Public Property ZComboBoxId As Integer

        ''' <summary>
        ''' Fills the list named by ZComboBoxId (4: the case types, in the order of gCaseImages),
        ''' showing the description and keeping the id as the value.
        ''' </summary>
        Public Sub LoadComboBox()
            ' Any other id returns at once and leaves Items and DataSource as they were.
            If ZComboBoxId <> 4 Then Exit Sub
            Dim table As New DataTable
            ' SqlDataAdapter.Fill opens gDBConnection1 if it is closed and closes it again
            ' afterwards.
            Using da As New SqlDataAdapter(swglobals.CaseTypeSQL, swglobals.gDBConnection1)
                da.Fill(table)
            End Using
            ' DisplayMember and ValueMember are set before DataSource, so the list is built once
            ' with the right columns. swfrmStandard binds SelectedValue only when DataSource is
            ' set, so this must run before that form's Load.
            DisplayMember = "description"
            ValueMember = "case_type_id"
            DataSource = table
        End Sub
    End Class

    ''' <summary>
    ''' A tab control that draws its own captions, the selected one in bold.
    ''' </summary>
    Public Class swTabControl
        Inherits TabControl

        ''' <summary>
        ''' TabControl calls this only when DrawMode is OwnerDrawFixed.
        ''' </summary>
        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            Dim page As TabPage = TabPages(e.Index)
            Dim style As FontStyle = If(e.Index = SelectedIndex, FontStyle.Bold, FontStyle.Regular)
            Using f As New Font(Font, style), b As New SolidBrush(page.ForeColor)
                ' An owner-drawn tab gets no background of its own, so the rectangle is filled
                ' first; otherwise earlier captions would show through.
                e.Graphics.FillRectangle(SystemBrushes.Control, e.Bounds)
                Dim sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                ' The caption is centred both ways in the tab's rectangle and uses the page's own
                ' ForeColor.
                e.Graphics.DrawString(page.Text, f, b, RectangleF.op_Implicit(e.Bounds), sf)
            End Using
            ' The base call raises DrawItem, so handlers can still draw over the caption.
            MyBase.OnDrawItem(e)
        End Sub
    End Class

    ''' <summary>
    ''' Draws an RTF string into a rectangle: paragraphs (\par, \line), bold, italic and
    ''' underline, with the words wrapped to the rectangle's width when WordWrap is on.
    ''' </summary>
    Public Class RTFCell
        Public Property Rtf As String = ""
        Public Property Font As Font = SystemFonts.DefaultFont
        Public Property ForeColor As Color = Color.Black
        Public Property BackColor As Color = Color.White
        Public Property WordWrap As Boolean = True

        Private Structure Run
            Public Text As String
            Public Style As FontStyle
            Public NewLine As Boolean
        End Structure

        ''' <summary>
        ''' Splits the RTF into text runs with their style; a run with NewLine starts a paragraph.
        ''' </summary>
        Private Function Parse() As List(Of Run)
            Dim runs As New List(Of Run)
            ' The style is pushed at each "{" and popped at "}", so formatting set inside a group
            ' ends with that group.
            Dim styles As New Stack(Of FontStyle)
            Dim style As FontStyle = FontStyle.Regular
            Dim text As New Text.StringBuilder
            ' A value of -1 means text is kept. Otherwise it holds the depth of the group being
            ' discarded, and its content is dropped until that group's "}".
            Dim skipDepth As Integer = -1
            Dim depth As Integer = 0
            Dim s As String = Rtf
            Dim i As Integer = 0
            ' A run is emitted when text is pending or a paragraph ends. A \par with nothing
            ' pending therefore gives an empty NewLine run, which RenderTo draws as a blank line.
            Dim flush = Sub(newLine As Boolean)
                            If text.Length > 0 OrElse newLine Then runs.Add(New Run With {.Text = text.ToString, .Style = style, .NewLine = newLine})
                            text.Clear()
                        End Sub
            While i < s.Length
                Dim c As Char = s(i)
                If c = "{"c Then
                    flush(False) : styles.Push(style) : depth += 1 : i += 1
                    ' Marks a "{\*" destination for skipping. In "{\*\generator x}" the brace
                    ' makes depth 1 and sets skipDepth to 1, so everything up to the matching "}"
                    ' is dropped. Only the outermost skipped group is recorded.
                    If i + 1 < s.Length AndAlso s.Substring(i, 2) = "\*" AndAlso skipDepth < 0 Then skipDepth = depth
                ElseIf c = "}"c Then
                    flush(False)
                    ' Skipping ends only when the "}" closes the very group that started it; inner
                    ' groups leave skipDepth unchanged.
                    If skipDepth = depth Then skipDepth = -1
                    depth -= 1 : If styles.Count > 0 Then style = styles.Pop()
                    i += 1
                ElseIf c = "\"c AndAlso i + 1 < s.Length Then
                    Dim n As Char = s(i + 1)
                    ' "\\", "\{" and "\}" stand for the literal character.
                    If n = "\"c OrElse n = "{"c OrElse n = "}"c Then
                        If skipDepth < 0 Then text.Append(n)
                        i += 2
                    ElseIf n = "'"c AndAlso i + 3 < s.Length Then
                        ' The two hex digits are used directly as the character code, with no code
                        ' page applied. For example, \'41 gives code 0x41.
                        If skipDepth < 0 Then text.Append(ChrW(Convert.ToInt32(s.Substring(i + 2, 2), 16)))
                        i += 4
                    ElseIf Char.IsLetter(n) Then
                        ' A control word is its letters, then an optional "-" and digits as its
                        ' argument, then one optional space that is consumed. For "\b0 x", word is
                        ' "b", arg is "0", and i moves to the "x".
                        Dim j As Integer = i + 1
                        While j < s.Length AndAlso Char.IsLetter(s(j)) : j += 1 : End While
                        Dim word As String = s.Substring(i + 1, j - i - 1)
                        Dim k As Integer = j
                        If k < s.Length AndAlso s(k) = "-"c Then k += 1
                        While k < s.Length AndAlso Char.IsDigit(s(k)) : k += 1 : End While
                        Dim arg As String = s.Substring(j, k - j)
                        If k < s.Length AndAlso s(k) = " "c Then k += 1
                        i = k
                        ' Inside a skipped group the control word is already consumed but has no
                        ' effect.
                        If skipDepth >= 0 Then Continue While
                        Select Case word
                            Case "par", "line" : flush(True)
                            Case "tab" : text.Append(vbTab)
                            Case "b", "i", "ul", "ulnone", "plain"
                                flush(False)
                                ' Any word other than b and i maps to Underline, which covers both
                                ' ul and ulnone.
                                Dim f As FontStyle = If(word = "b", FontStyle.Bold, If(word = "i", FontStyle.Italic, FontStyle.Underline))
                                If word = "plain" Then
                                    style = FontStyle.Regular
                                ElseIf arg = "0" OrElse word = "ulnone" Then
                                    style = style And Not f
                                Else
                                    style = style Or f
                                End If
                            ' These destinations are dropped from here to the end of the enclosing
                            ' group, since skipDepth takes the current depth.
                            Case "fonttbl", "colortbl", "stylesheet", "info", "pict"
                                skipDepth = depth
                        End Select
                    Else
                        ' Any other control symbol, such as "\~", is skipped as two characters.
                        i += 2
                    End If
                ElseIf c = vbCr OrElse c = vbLf Then
                    ' Raw CR and LF in RTF are not text. Line breaks come only from \par and
                    ' \line.
                    i += 1
                Else
                    ' A lone "\" as the last character also reaches this branch and is kept as
                    ' text.
                    If skipDepth < 0 Then text.Append(c)
                    i += 1
                End If
            End While
            ' Emits any text left after the last control word or brace.
            flush(False)
            Return runs
        End Function

        ''' <summary>
        ''' Draws the text into the rectangle and returns the height the text needed.
        ''' </summary>
        Public Function RenderTo(ByVal g As Graphics, ByVal bounds As Rectangle) As Integer
            ' The text starts 2 pixels in from the left and 1 pixel down from the top.
            Dim x As Single = bounds.Left + 2
            Dim y As Single = bounds.Top + 1
            Dim lineHeight As Single = Font.GetHeight(g)
            Dim sf As StringFormat = StringFormat.GenericTypographic
            ' Typographic format drops GDI+ padding, so the measured widths of words add up to a
            ' line. Trailing spaces must be measured because each word keeps the space that
            ' follows it.
            sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
            Dim state As Drawing2D.GraphicsState = g.Save()
            ' Drawing is clipped to bounds, but the returned height still counts lines that fall
            ' outside them. The saved state restores the caller's clip afterwards.
            g.SetClip(bounds)
            Using brush As New SolidBrush(ForeColor)
                For Each r As Run In Parse()
                    If r.NewLine AndAlso r.Text = "" Then
                        x = bounds.Left + 2 : y += lineHeight : Continue For
                    End If
                    Using f As New Font(Font, r.Style)
                        ' The lookbehind splits after each space and keeps the space with its
                        ' word. "ab cd" becomes "ab " and "cd".
                        For Each word As String In Text.RegularExpressions.Regex.Split(r.Text, "(?<= )")
                            If word = "" Then Continue For
                            Dim w As Single = g.MeasureString(word, f, PointF.Empty, sf).Width
                            ' A word moves to the next line only when it overflows and is not
                            ' already at the line's start. A word wider than the box is therefore
                            ' drawn alone on a line and clipped.
                            If WordWrap AndAlso x + w > bounds.Right AndAlso x > bounds.Left + 2 Then
                                x = bounds.Left + 2 : y += lineHeight
                            End If
                            g.DrawString(word, f, brush, x, y, sf)
                            x += w
                        Next
                    End Using
                    ' A paragraph that had text ends here; empty paragraphs were already handled
                    ' above.
                    If r.NewLine Then x = bounds.Left + 2 : y += lineHeight
                Next
            End Using
            g.Restore(state)
            ' The height is the last line's top plus one line, measured from bounds.Top. With top
            ' 0 and lineHeight 15, one line gives 1+15=16 and two lines give 31. Text ending in
            ' \par counts one extra line.
            Return CInt(y + lineHeight - bounds.Top)
        End Function
    End Class

End Namespace

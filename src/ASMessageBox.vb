''' <summary>
''' Shows a modal dialog with an optional system icon, a message and up to three buttons, and
''' returns which button answered. Show builds a fresh form and buttons in shared fields.
''' UpdateDisplay hides any button with no caption and works out the width of the button row. On
''' each paint, the form's Paint handler measures the message, sizes the form and places the
''' buttons, and SizeChanged shifts the form so its centre stays put as it grows or shrinks. Because
''' all state is shared, one box is served at a time; a click handler records the answer, then hides
''' the form to end the modal call.
''' </summary>
Public Class ASMessageBox
    ''' <summary>
    ''' Layout distances are in pixels; the message starts at LABELLEFTMARGIN when an icon is drawn,
    ''' and at PICTURELEFTMARGIN when there is none.
    ''' </summary>
    Const PICTURELEFTMARGIN As Single = 10.0
    Const LABELLEFTMARGIN As Single = 60.0
    Const RIGHTMARGIN As Single = 10.0
    Const TOPMARGIN As Single = 10.0
    Const BOTTOMMARGIN As Single = 35.0
    Const SINGLELINEHEIGHT As Single = 13
    Const BUTTONWIDTH As Single = 75
    Const BUTTONHEIGHT As Single = 23
    Const GAPBETWEENBUTTONS As Single = 15.0
    Const GAPBETWEENBUTTONANDLABEL As Single = 15.0
    Shared WithEvents m_Button1 As Button
    Shared WithEvents m_Button2 As Button
    Shared WithEvents m_Button3 As Button
    Shared WithEvents m_DescriptionLabel As Label
    Shared WithEvents m_DisplayForm As Form

    ''' <summary>
    ''' Last known form size, used by the SizeChanged handler to work out how far the form grew.
    ''' </summary>
    Shared m_DisplayFormSize As Size
    ''' <summary>
    ''' Width of the visible buttons plus the gaps between them, set by UpdateDisplay and read while
    ''' painting.
    ''' </summary>
    Shared m_ButtonsLength As Single
    ''' <summary>
    ''' The value Show returns; Show presets it for a title-bar close, and a button click overwrites
    ''' it.
    ''' </summary>
    Shared m_ThisResult As ASMessageBoxResults
    Shared m_Icon As MessageBoxIcon
    Shared m_Message As String

    ''' <summary>
    ''' An empty caption leaves that button out; the result names the button by its position, not by
    ''' its caption.
    ''' </summary>
    Overloads Shared Function Show(ByVal Message As String, Optional ByVal Title As String = "", Optional ByVal Icon As MessageBoxIcon = MessageBoxIcon.None, Optional ByVal Button1Text As String = "", Optional ByVal Button2Text As String = "", Optional ByVal Button3Text As String = "") As ASMessageBoxResults

        m_Icon = Icon
        m_Message = Message

        m_DisplayForm = New Form
        ' Taken before the size is zeroed, so the first SizeChanged measures its change from the
        ' default form size.
        m_DisplayFormSize = m_DisplayForm.Size

        m_DisplayForm.Width = 0
        m_DisplayForm.Height = 0
        m_DisplayForm.FormBorderStyle = FormBorderStyle.FixedDialog
        m_DisplayForm.MaximizeBox = False
        m_DisplayForm.MinimizeBox = False
        m_DisplayForm.StartPosition = FormStartPosition.CenterParent
        m_DisplayForm.ShowInTaskbar = False
        m_DisplayForm.Text = Title
        m_Button1 = New Button
        m_Button2 = New Button
        m_Button3 = New Button
        m_Button1.Width = BUTTONWIDTH
        m_Button1.Height = BUTTONHEIGHT
        m_Button2.Width = BUTTONWIDTH
        m_Button2.Height = BUTTONHEIGHT
        m_Button3.Width = BUTTONWIDTH
        m_Button3.Height = BUTTONHEIGHT
        m_Button1.Text = Button1Text
        m_Button2.Text = Button2Text
        m_Button3.Text = Button3Text
        m_DisplayForm.Controls.Add(m_Button1)
        m_DisplayForm.Controls.Add(m_Button2)
        m_DisplayForm.Controls.Add(m_Button3)
        ' Must run before the form is shown, because the Paint handler lays out buttons from
        ' m_ButtonsLength and from the zeroed widths of hidden buttons.
        UpdateDisplay()
        ' Closing the box from its title bar answers as its last button, as a message box's
        ' Cancel does.
        m_ThisResult = If(Button3Text <> "", ASMessageBoxResults.Button3, If(Button2Text <> "", ASMessageBoxResults.Button2, ASMessageBoxResults.Button1))
        ' Blocks until a button hides the form or the title bar closes it.
        m_DisplayForm.ShowDialog()
        ' Each call disposes its form, and the next Show builds a new one.
        m_DisplayForm.Dispose()
        Return m_ThisResult
    End Function

    Private Shared Sub UpdateDisplay()
        Dim But1Text, But2Text, But3Text As String
        Dim NumberOfButtons As Integer = 3
        Dim ButtonWidth As Single
        But1Text = m_Button1.Text
        But2Text = m_Button2.Text
        But3Text = m_Button3.Text
        ' A hidden button gets zero width, so the Left chain in the Paint handler leaves no room
        ' for it.
        If But1Text = "" Then
            m_Button1.Visible = False
            m_Button1.Width = 0
            NumberOfButtons -= 1
        Else
            m_Button1.Text = But1Text
            ButtonWidth = m_Button1.Width
        End If
        If But2Text = "" Then
            m_Button2.Visible = False
            m_Button2.Width = 0
            NumberOfButtons -= 1
        Else
            m_Button2.Text = But2Text
            ButtonWidth = m_Button2.Width
        End If
        If But3Text = "" Then
            m_Button3.Visible = False
            m_Button3.Width = 0
            NumberOfButtons -= 1
        Else
            m_Button3.Text = But3Text
            ButtonWidth = m_Button3.Width
        End If
        ' With three captions this gives 75*3 + 15*2 = 255; with two captions it gives 75*2 + 15 =
        ' 165.
        m_ButtonsLength = (ButtonWidth * NumberOfButtons) _
                + (GAPBETWEENBUTTONS * (NumberOfButtons - 1))
    End Sub

    Private Shared Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_Button1.Click
        m_ThisResult = ASMessageBoxResults.Button1
        ' Hiding a form shown with ShowDialog ends the dialog, so Show resumes and returns this
        ' value.
        m_DisplayForm.Hide()
    End Sub
    Private Shared Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_Button2.Click
        m_ThisResult = ASMessageBoxResults.Button2
        m_DisplayForm.Hide()
    End Sub

    Private Shared Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_Button3.Click
        m_ThisResult = ASMessageBoxResults.Button3
        m_DisplayForm.Hide()
    End Sub

    ''' <summary>
    ''' Runs on every repaint, so the form size and button positions are worked out again each time
    ''' from the message and the button row width.
    ''' </summary>
    Private Shared Sub DisplayForm_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles m_DisplayForm.Paint
        Dim Message As String
        Dim LabelLeft As Single = LABELLEFTMARGIN
        Dim StringFormat As StringFormat
        Dim StringFont As Font
        Dim SizeF As SizeF
        Dim MaxSizeF As SizeF
        Dim Characters As Integer
        Dim Lines As Integer
        Dim TextBottomLine As Single
        Message = m_Message
        Select Case m_Icon
            Case MessageBoxIcon.Error
                e.Graphics.DrawIcon(SystemIcons.Error, PICTURELEFTMARGIN, TOPMARGIN)
            Case MessageBoxIcon.Exclamation
                e.Graphics.DrawIcon(SystemIcons.Exclamation, PICTURELEFTMARGIN, TOPMARGIN)
            Case MessageBoxIcon.Information
                e.Graphics.DrawIcon(SystemIcons.Asterisk, PICTURELEFTMARGIN, TOPMARGIN)
            Case MessageBoxIcon.Question
                e.Graphics.DrawIcon(SystemIcons.Question, PICTURELEFTMARGIN, TOPMARGIN)
            ' With no icon the text moves left to the icon's margin; any other icon value draws
            ' nothing but keeps the wider margin.
            Case MessageBoxIcon.None
                LabelLeft = PICTURELEFTMARGIN
            Case Else
        End Select
        StringFormat = New StringFormat
        StringFormat.FormatFlags = StringFormatFlags.DisplayFormatControl

        StringFont = New Font(m_DisplayForm.Font, FontStyle.Regular)
        ' The message wraps within at most 1000 wide and 3000 high.
        MaxSizeF = New SizeF(1000, 3000)
        SizeF = New SizeF
        SizeF = e.Graphics.MeasureString(Message, StringFont, _
                        MaxSizeF, StringFormat, Characters, Lines)
        ' Keeps a text area at least 20 high, so the buttons sit below even a short message.
        If SizeF.Height < 20 Then
            SizeF.Height = 20
        End If

        m_DisplayForm.Width = LabelLeft + SizeF.Width + RIGHTMARGIN
        ' For a single-line message this gives 10 + 20 + 15 + 23 + 35 = 103 high.
        m_DisplayForm.Height = TOPMARGIN + SizeF.Height _
                                + GAPBETWEENBUTTONANDLABEL + BUTTONHEIGHT _
                                + BOTTOMMARGIN

        ' A narrow message still leaves room for the button row, with the label margin added on
        ' each side; 255 of buttons and a 60 margin make the form 375 wide.
        If m_DisplayForm.Width < m_ButtonsLength Then
            m_DisplayForm.Width = m_ButtonsLength + (LabelLeft * 2)
        End If

        ' The buttons sit one gap below the measured text.
        TextBottomLine = TOPMARGIN + SizeF.Height + GAPBETWEENBUTTONANDLABEL
        m_Button1.Top = TextBottomLine
        m_Button2.Top = TextBottomLine
        m_Button3.Top = TextBottomLine

        ' The button row is centred; with a form 300 wide and a row 255 wide, the first button
        ' starts about 22 from the left. A hidden button takes no gap after it.
        m_Button1.Left = (m_DisplayForm.Width / 2) - (m_ButtonsLength / 2)
        m_Button2.Left = m_Button1.Left + m_Button1.Width + If(m_Button1.Width > 0, GAPBETWEENBUTTONS, 0)
        m_Button3.Left = m_Button2.Left + m_Button2.Width + If(m_Button2.Width > 0, GAPBETWEENBUTTONS, 0)

        ' Uses the same font and format as the measurement, so the text fits the computed size.
        e.Graphics.DrawString(Message, StringFont, _
                        SystemBrushes.ControlText, LabelLeft, TOPMARGIN, StringFormat)
        StringFont.Dispose()
        StringFormat.Dispose()

    End Sub
    Private Shared Sub m_DisplayForm_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_DisplayForm.SizeChanged
        ' Moving back by half the growth keeps the centre fixed; if the width grows by 100, Left
        ' moves back 50.
        m_DisplayForm.Left = m_DisplayForm.Left - ((sender.width - m_DisplayFormSize.Width) / 2)
        m_DisplayForm.Top = m_DisplayForm.Top - ((sender.height - m_DisplayFormSize.Height) / 2)
        ' Stored so that the next change is measured from this size.
        m_DisplayFormSize = sender.size
    End Sub
End Class

Public Class ASMessageBoxTests

    ''' <summary>
    ''' Clicks, while the box is up, the button that shows the given caption, after noting which
    ''' buttons the box shows.
    ''' </summary>
    Private Shared Function ShowAndClick(ByVal Caption As String, ByRef Shown As List(Of String)) As ASMessageBoxResults
        Dim Seen As New List(Of String)
        Dim Clicker As New Timer With {.Interval = 200}
        AddHandler Clicker.Tick,
            Sub()
                For Each Box As Form In Application.OpenForms
                    Dim Buttons = Box.Controls.OfType(Of Button)().ToList()
                    If Buttons.Count = 0 Then Continue For
                    Clicker.Stop()
                    Seen.AddRange(From B In Buttons Where B.Visible Select B.Text)
                    Buttons.First(Function(B) B.Text = Caption).PerformClick()
                    Exit For
                Next
            End Sub
        Clicker.Start()
        Dim Result = ASMessageBox.Show("The selected member is not valid.", "Apex tie", MessageBoxIcon.Exclamation, "Reselect", "Cancel", "")
        Clicker.Dispose()
        Shown = Seen
        Return Result
    End Function

    <Fact>
    Public Sub ReturnsTheClickedButtonAndHidesAnEmptyOne()
        Dim Shown As List(Of String) = Nothing
        Assert.Equal(ASMessageBoxResults.Button2, ShowAndClick("Cancel", Shown))
        Assert.Equal({"Reselect", "Cancel"}, Shown)
        Assert.Equal(ASMessageBoxResults.Button1, ShowAndClick("Reselect", Shown))
    End Sub
End Class

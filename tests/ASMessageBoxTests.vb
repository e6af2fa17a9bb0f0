Public Class ASMessageBoxTests

    ''' <summary>Shows the box and clicks, while it is up, the button with the given caption.</summary>
    Private Shared Function ShowAndClick(ByVal Caption As String, ByRef Shown As List(Of String)) As ASMessageBoxResults
        Using Watcher As New Host.DialogWatcher(New Queue(Of String)({Caption}))
            ShowAndClick = ASMessageBox.Show("The selected member is not valid.", "Apex tie", MessageBoxIcon.Exclamation, "Reselect", "Cancel", "")
            Shown = Watcher.Shown
        End Using
    End Function

    <Fact>
    Public Sub ReturnsTheClickedButtonAndHidesAnEmptyOne()
        Dim Shown As List(Of String) = Nothing
        Assert.Equal(ASMessageBoxResults.Button2, ShowAndClick("Cancel", Shown))
        Assert.Equal({"Apex tie: Reselect / Cancel"}, Shown)
        Assert.Equal(ASMessageBoxResults.Button1, ShowAndClick("Reselect", Shown))
        ' Closed from its title bar (no button has that caption), the box answers its last button.
        Assert.Equal(ASMessageBoxResults.Button2, ShowAndClick("Close", Shown))
    End Sub
End Class

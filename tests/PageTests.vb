Public Class PageTests

    <Fact>
    Public Sub TestPageOpensEmpty()
        Using Page As New TestPage
            Page.Show()
            Assert.Empty(Page.Controls)
            Assert.Equal("TestPage", Page.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PictureLoaderGivesTheEmbeddedPictureOrNothing()
        Dim Tests = GetType(PageTests).Assembly
        Assert.Equal(New Drawing.Size(1, 1), Common.LoadPictureFromEmbeddedResource("Pixel.gif", Tests).Size)
        Assert.Null(Common.LoadPictureFromEmbeddedResource("Missing.gif", Tests))
    End Sub
End Class

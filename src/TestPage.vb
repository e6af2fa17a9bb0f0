''' <summary>
''' Empty property page; it only builds the designer's component container.
''' </summary>
Public Class TestPage

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

End Class

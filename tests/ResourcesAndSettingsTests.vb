Imports Xunit

Public Class ResourcesAndSettingsTests
    <Fact>
    Public Sub GetBitmapLoadsTheSelectionImage()
        Dim image = GetBitmap()
        Assert.Equal(16, image.Width)
        Assert.Equal(16, image.Height)
    End Sub

    <Fact>
    Public Sub GetSettingsReturnsOneSettingsInstance()
        Assert.IsAssignableFrom(Of Configuration.ApplicationSettingsBase)(GetSettings())
        ' Assert.Same checks reference identity, so repeated calls must return one shared instance
        ' rather than new ones.
        Assert.Same(GetSettings(), GetSettings())
    End Sub
End Class

' The part of App that the XAML build would generate from App.xaml.
Partial Class App
    Shared Sub Main()
        Start(Function() New App())
    End Sub

    Private Sub InitializeComponent()
        LoadComponent(Me, New Uri("ms-appx:///App.xaml"))
    End Sub
End Class

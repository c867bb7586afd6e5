' The part of MainPage that the XAML build would generate from MainPage.xaml.
Partial Class MainPage
    Private WithEvents button As Global.Windows.UI.Xaml.Controls.Button
    Private WithEvents listBox As Global.Windows.UI.Xaml.Controls.ListBox
    Private WithEvents cmdConnect As Global.Windows.UI.Xaml.Controls.Button

    Private Sub InitializeComponent()
        Global.Windows.UI.Xaml.Application.LoadComponent(Me, New Uri("ms-appx:///MainPage.xaml"))
        button = FindName("button")
        listBox = FindName("listBox")
        cmdConnect = FindName("cmdConnect")
    End Sub
End Class

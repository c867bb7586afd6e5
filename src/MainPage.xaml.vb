' Finds a device through cls_BlinkStick and opens it: button stores the result of FindFirstAsync
' in theBS, lists its ID and enables cmdConnect, whose handler opens that ID and logs the outcome
' to listBox.
Imports Windows.Foundation
Imports Windows.UI.Popups
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Controls
Imports Windows.UI.Xaml.Media

Public NotInheritable Class MainPage
    Inherits Page

    Dim cBS As New cls_BlinkStick
    ''' <summary>
    ''' Shared between both handlers; cmdConnect_Click reads theBS.ID.
    ''' </summary>
    Dim theBS As New cls_BlinkStick.BlinkStick

    Public Sub New()

        InitializeComponent()

    End Sub

    Private Async Sub button_Click(sender As Object, e As RoutedEventArgs) Handles button.Click

        theBS = Await cBS.FindFirstAsync
        If theBS IsNot Nothing Then
            ' Repeated finds append again, so the same ID can appear more than once.
            listBox.Items.Add(theBS.ID)
        Else
            listBox.Items.Clear()
        End If
        ' Keeps cmdConnect disabled while theBS is Nothing, which guards the theBS.ID dereference
        ' in cmdConnect_Click.
        cmdConnect.IsEnabled = (theBS IsNot Nothing)
    End Sub

    Private Async Sub cmdConnect_Click(sender As Object, e As RoutedEventArgs) Handles cmdConnect.Click
        Dim TheBSConnected As Boolean = Await cBS.OpenDeviceAsync(theBS.ID)
        If TheBSConnected Then
            listBox.Items.Add("Connected")
        Else
            listBox.Items.Add("Not Connected")
        End If
    End Sub
End Class

' Stand-in for the parts of Windows that BSTest4 calls: the UWP app model and XAML controls,
' run on the console, and the HID device API, whose bus is the folder that HID_DEVICES names.
' Each file in that folder is one attached device: its name is the Id, its text the selector.

Namespace Windows.UI.Xaml
    Public Class Application
        Public Event Suspending As EventHandler(Of SuspendingEventArgs)
        Public ReadOnly Property DebugSettings As New DebugSettings

        Public Shared Sub Start(callback As Func(Of Application))
            Window.Current = New Window()
            callback().Launch()
        End Sub

        Private Sub Launch()
            OnLaunched(New LaunchActivatedEventArgs())
            If Window.Current.Activated Then Window.Current.Run()
            RaiseEvent Suspending(Me, New SuspendingEventArgs())
        End Sub

        Protected Overridable Sub OnLaunched(args As LaunchActivatedEventArgs)
        End Sub

        ' Makes the stand-in control of each element with an x:Name in the XAML that the uri names.
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            Dim xaml = XDocument.Load(Path.Combine(AppContext.BaseDirectory, resourceLocator.AbsolutePath.TrimStart("/"c)))
            For Each element In xaml.Descendants()
                Dim name = element.Attribute(XName.Get("Name", "http://schemas.microsoft.com/winfx/2006/xaml"))
                If name Is Nothing Then Continue For
                Dim control = Activator.CreateInstance(Type.GetType("Windows.UI.Xaml.Controls." & element.Name.LocalName))
                If element.Attribute("Content") IsNot Nothing Then control.Content = element.Attribute("Content").Value
                DirectCast(component, Page).Named.Add(name.Value, control)
            Next
        End Sub
    End Class

    Public Class DebugSettings
        Public Property EnableFrameRateCounter As Boolean
    End Class

    Public Class RoutedEventArgs
    End Class

    Public Class Window
        Public Shared Property Current As Window
        Public Property Content As Object
        Friend Activated As Boolean

        Public Sub Activate()
            Activated = True
        End Sub

        ' Prints the page, then clicks the enabled button whose caption each typed line is.
        Friend Sub Run()
            Dim page = DirectCast(DirectCast(Content, Frame).Content, Page)
            Do
                Console.Write(String.Concat(page.Named.Values))
                Dim line = Console.ReadLine()
                If line Is Nothing Then Return
                For Each button In page.Named.Values.OfType(Of Button)()
                    If button.IsEnabled AndAlso line = button.Content Then button.RaiseClick()
                Next
            Loop
        End Sub
    End Class
End Namespace

Namespace Windows.UI.Xaml.Controls
    Public Class Frame
        Public Property Content As Object
        Public Event NavigationFailed As EventHandler(Of NavigationFailedEventArgs)

        Public Function Navigate(sourcePageType As Type, parameter As Object) As Boolean
            Try
                Content = Activator.CreateInstance(sourcePageType)
                Return True
            Catch ex As Exception
                RaiseEvent NavigationFailed(Me, New NavigationFailedEventArgs With {.SourcePageType = sourcePageType})
                Return False
            End Try
        End Function
    End Class

    Public Class Page
        Friend ReadOnly Named As New OrderedDictionary(Of String, Object)

        ''' <summary>
        ''' The real FindName returns null for a name the page does not hold, but this stub's
        ''' dictionary indexer throws KeyNotFoundException instead.
        ''' </summary>
        Public Function FindName(name As String) As Object
            Return Named(name)
        End Function
    End Class

    Public Class Button
        Public Event Click As EventHandler(Of RoutedEventArgs)
        Public Property Content As Object
        Public Property IsEnabled As Boolean = True

        Friend Sub RaiseClick()
            RaiseEvent Click(Me, New RoutedEventArgs())
        End Sub

        Public Overrides Function ToString() As String
            Return "[" & Content & "]" & If(IsEnabled, "", " (disabled)") & vbLf
        End Function
    End Class

    Public Class ListBox
        Public ReadOnly Property Items As New List(Of Object)

        Public Overrides Function ToString() As String
            Return String.Concat(Items.Select(Function(item) "  " & item & vbLf))
        End Function
    End Class
End Namespace

Namespace Windows.UI.Xaml.Navigation
    Public Class NavigationFailedEventArgs
        Public Property SourcePageType As Type
    End Class
End Namespace

Namespace Windows.ApplicationModel
    Public Class SuspendingEventArgs
        Public ReadOnly Property SuspendingOperation As New SuspendingOperation
    End Class

    Public Class SuspendingOperation
        Public Function GetDeferral() As SuspendingDeferral
            Return New SuspendingDeferral()
        End Function
    End Class

    Public Class SuspendingDeferral
        Public Sub Complete()
            ' The real deferral only tells the system that suspending work is done, but this stub
            ' also prints Suspended, which the tests read as the end of a run.
            Console.WriteLine("Suspended")
        End Sub
    End Class
End Namespace

Namespace Windows.ApplicationModel.Activation
    Public Enum ApplicationExecutionState
        NotRunning
        Terminated
    End Enum

    Public Class LaunchActivatedEventArgs
        ''' <summary>
        ''' These are fixed values, so every launch in this stub looks like a first launch with no
        ''' prelaunch and no arguments, whereas the real class reports how the app was actually
        ''' activated.
        ''' </summary>
        Public ReadOnly Property PreviousExecutionState As ApplicationExecutionState = ApplicationExecutionState.NotRunning
        Public ReadOnly Property PrelaunchActivated As Boolean = False
        Public ReadOnly Property Arguments As String = ""
    End Class
End Namespace

Namespace Windows.Storage
    Public Enum FileAccessMode
        Read
        ReadWrite
    End Enum
End Namespace

Namespace Windows.Devices.Enumeration
    Public Class DeviceInformation
        Public Property Id As String

        ' The device files on the bus; none where HID_DEVICES is unset or names no folder.
        Friend Shared Function Attached() As String()
            Dim bus = Environment.GetEnvironmentVariable("HID_DEVICES")
            Return If(Directory.Exists(bus), Directory.GetFiles(bus), Array.Empty(Of String)())
        End Function

        Public Shared Function FindAllAsync(selector As String) As Task(Of DeviceInformation())
            Return Task.FromResult(Attached().Where(Function(file) System.IO.File.ReadAllText(file).Trim() = selector).
                Select(Function(file) New DeviceInformation With {.Id = Path.GetFileName(file)}).
                OrderBy(Function(device) device.Id, StringComparer.Ordinal).ToArray())
        End Function
    End Class
End Namespace

Namespace Windows.Devices.HumanInterfaceDevice
    Public Class HidDevice
        Implements IDisposable
        Private ReadOnly Stream As FileStream

        Private Sub New(stream As FileStream)
            Me.Stream = stream
        End Sub

        ''' <summary>
        ''' The real method returns an Advanced Query Syntax string, but this stub returns the four
        ''' values as space-separated four-digit hex, the exact text a bus file must hold to match.
        ''' </summary>
        Public Shared Function GetDeviceSelector(usagePage As UShort, usageId As UShort, vendorId As UShort, productId As UShort) As String
            Return String.Format("{0:X4} {1:X4} {2:X4} {3:X4}", usagePage, usageId, vendorId, productId)
        End Function

        ' Opens the device's file with the access that mode asks; Nothing where that fails.
        Public Shared Function FromIdAsync(deviceId As String, accessMode As Windows.Storage.FileAccessMode) As Task(Of HidDevice)
            Dim file = Enumeration.DeviceInformation.Attached().FirstOrDefault(Function(path) IO.Path.GetFileName(path) = deviceId)
            If file Is Nothing Then Return Task.FromResult(Of HidDevice)(Nothing)
            Try
                Dim access = If(accessMode = Windows.Storage.FileAccessMode.Read, FileAccess.Read, FileAccess.ReadWrite)
                Return Task.FromResult(New HidDevice(New FileStream(file, FileMode.Open, access, FileShare.ReadWrite)))
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Return Task.FromResult(Of HidDevice)(Nothing)
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Stream.Dispose()
        End Sub
    End Class
End Namespace

' Console and HID_DEVICES are process-wide, so these tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class AppTests
    Implements IDisposable

    ''' <summary>
    ''' This is the selector text the stub builds, in its field order: usage page, usage id, vendor
    ''' id, product id.
    ''' </summary>
    Private Const Stick = "FF00 0001 20A0 41E5"
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test starts with its own empty temporary
    ''' bus.
    ''' </summary>
    Private ReadOnly Bus As String = Directory.CreateTempSubdirectory().FullName

    Public Sub New()
        Environment.SetEnvironmentVariable("HID_DEVICES", Bus)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete also removes device files that a test left attached.
        Directory.Delete(Bus, True)
    End Sub

    Private Sub Attach(id As String, Optional selector As String = Stick)
        File.WriteAllText(Path.Combine(Bus, id), selector)
    End Sub

    Private Sub Unplug(id As String)
        File.Delete(Path.Combine(Bus, id))
    End Sub

    ' Runs the program as it starts itself, typing the lines that typed gives, each asked for
    ' only when the window reads it, and gives what the window printed.
    Private Function Run(typed As IEnumerable(Of String)) As String
        Dim window As New StringWriter()
        ' Typing pulls lines one at a time, so an iterator's Unplug calls run between clicks
        ' rather than before the run starts.
        Console.SetIn(New Typing(typed.GetEnumerator()))
        Console.SetOut(window)
        ' This invokes the Shared Main of App with no arguments, and the call returns only after
        ' input ends and Suspending has fired.
        GetType(MainPage).Assembly.EntryPoint.Invoke(Nothing, Nothing)
        Return window.ToString()
    End Function

    Private Class Typing
        Inherits TextReader
        Private ReadOnly Lines As IEnumerator(Of String)

        Public Sub New(lines As IEnumerator(Of String))
            Me.Lines = lines
        End Sub

        Public Overrides Function ReadLine() As String
            ' Returning Nothing is the end of input, which makes Window.Run return so that Launch
            ' raises Suspending.
            Return If(Lines.MoveNext(), Lines.Current, Nothing)
        End Function
    End Class

    Private Class BrokenPage
        Inherits Page
        Public Sub New()
            ' Activator.CreateInstance in Frame.Navigate fails here, so the stub raises
            ' NavigationFailed.
            Throw New InvalidOperationException()
        End Sub
    End Class

    <Fact>
    Public Sub StartShowsMainPage()
        Assert.StartsWith("[Button]" & vbLf & "[Connect]" & vbLf & "Suspended", Run({}))
    End Sub

    <Fact>
    Public Sub SearchAppendsFirstStickAndEmptiesWhenNoneIsAttached()
        ' Each of these decoys differs from Stick in one field (vendor, product, usage), so only
        ' stick1 and stick2 match, and stick1 sorts first.
        Attach("0vendor", "FF00 0001 20A1 41E5")
        Attach("1product", "FF00 0001 20A0 41E6")
        Attach("2usage", "FF00 0002 20A0 41E5")
        Attach("stick1")
        Attach("stick2")
        Dim typed = Iterator Function() As IEnumerable(Of String)
                        Yield "Button"
                        Yield "Button"
                        ' These files are removed only when the third line is asked for, after the
                        ' second click's output has been printed.
                        Unplug("stick1")
                        Unplug("stick2")
                        Yield "Button"
                        Yield "Connect"
                    End Function
        ' Once the list empties, Connect is disabled, so the typed Connect clicks nothing and the
        ' page is printed unchanged.
        Assert.Equal(String.Join(vbLf, "[Button]", "[Connect]",
                                 "[Button]", "  stick1", "[Connect]",
                                 "[Button]", "  stick1", "  stick1", "[Connect]",
                                 "[Button]", "[Connect] (disabled)",
                                 "[Button]", "[Connect] (disabled)", "Suspended", ""), Run(typed()))
    End Sub

    <Fact>
    Public Sub ConnectOpensTheStickFoundAndFailsOnceItIsUnplugged()
        Attach("stick")
        Dim typed = Iterator Function() As IEnumerable(Of String)
                        Yield "Button"
                        Yield "Connect"
                        Unplug("stick")
                        Yield "Connect"
                    End Function
        Assert.EndsWith(String.Join(vbLf, "  stick", "  Connected", "  Not Connected", "[Connect]", "Suspended", ""), Run(typed()))
    End Sub

    <Fact>
    Public Sub EndOfInputSuspendsTheAppOnce()
        Dim shown = Run({"Button"})
        Assert.EndsWith("[Connect] (disabled)" & vbLf & "Suspended" & vbLf, shown)
        ' The first and last indexes are equal only when Suspended appears exactly once.
        Assert.Equal(shown.IndexOf("Suspended"), shown.LastIndexOf("Suspended"))
    End Sub

    <Fact>
    Public Sub FindAllGivesEveryStickInIdOrder()
        Attach("b")
        Attach("a")
        ' The id 0other sorts ahead of a ordinally but is left out because its product field
        ' differs.
        Attach("0other", "FF00 0001 20A0 41E6")
        Dim found = New cls_BlinkStick().FindAllAsync().Result
        Assert.Equal({"a", "b"}, found.Select(Function(stick) stick.ID))
    End Sub

    <Fact>
    Public Sub PageThatCannotBeMadeFailsNavigation()
        ' The run leaves Window.Current holding the frame that the app's launch navigated.
        Run({})
        Dim frame = DirectCast(Window.Current.Content, Frame)
        ' Assert.Throws matches the exact type Exception, not a subclass.
        Dim failure = Assert.Throws(Of Exception)(Sub() frame.Navigate(GetType(BrokenPage), Nothing))
        Assert.Equal("Failed to load Page " & GetType(BrokenPage).FullName, failure.Message)
    End Sub
End Class

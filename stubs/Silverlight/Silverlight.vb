' A stand-in for the Silverlight plug-in, which cannot be had here: it loads the app, reads its
' XAML, dispatches its events and shows its page as text in a console. Only what src/ uses.

Public Module Host

    Sub Main(args As String())
        Run(Assembly.LoadFrom(args(0)), Console.In, Console.Out)
    End Sub

    ' Starts the app, then prints the page whenever the dispatcher is idle and reads one line:
    ' N selects item N of the combo box, 0 clears the selection, the end of input exits.
    Public Sub Run(app As Assembly, input As TextReader, output As TextWriter)
        Dim dispatcher = Deployment.Current.Dispatcher
        SynchronizationContext.SetSynchronizationContext(dispatcher)
        HtmlPage.Window.Output = output
        dispatcher.Post(Sub(s) CType(Activator.CreateInstance(app.GetTypes().First(Function(t) t.IsSubclassOf(GetType(Application)))), Application).Start(), Nothing)
        Do
            dispatcher.RunUntilIdle()
            Application.Current.RootVisual.Render(output)
            output.Write("> ")
            Dim line = input.ReadLine()
            If line Is Nothing Then Exit Do
            dispatcher.Post(Sub(s)
                                Dim combo = Application.Current.RootVisual.All().OfType(Of ComboBox)().First()
                                combo.SelectedItem = If(CInt(line) = 0, Nothing, combo.ItemsSource.Cast(Of Object)().ElementAt(CInt(line) - 1))
                            End Sub, Nothing)
        Loop
        Application.Current.Stop()
    End Sub

End Module

Namespace Global.System.Windows

    Public Class Application
        Public Shared Property Current As Application
        Public Property RootVisual As FrameworkElement
        Public Event Startup As EventHandler(Of StartupEventArgs)
        Public Event [Exit] As EventHandler
        Public Event UnhandledException As EventHandler(Of ApplicationUnhandledExceptionEventArgs)

        Public Sub New()
            Current = Me
        End Sub

        Friend Sub Start()
            RaiseEvent Startup(Me, New StartupEventArgs())
        End Sub

        Friend Sub [Stop]()
            RaiseEvent [Exit](Me, EventArgs.Empty)
        End Sub

        Friend Sub Fail(ex As Exception)
            RaiseEvent UnhandledException(Me, New ApplicationUnhandledExceptionEventArgs With {.ExceptionObject = ex})
        End Sub

        ' Reads the XAML embedded in the component's assembly into the component.
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            Dim parts = resourceLocator.OriginalString.TrimStart("/"c).Split(";component/")
            Dim resource = component.GetType().Assembly.GetManifestResourceStream(parts(0) & "." & parts(1).Replace("/"c, "."c))
            Fill(component, XElement.Load(resource), component)
        End Sub

        ' Elements become controls, x:Name, string properties and {Binding X} are set, events are
        ' wired to the component's methods; property elements and layout attributes are skipped.
        Private Shared Sub Fill(target As Object, x As XElement, component As Object)
            For Each a In x.Attributes()
                Dim name = a.Name.LocalName
                Dim ev = target.GetType().GetEvent(name)
                Dim p = target.GetType().GetProperty(name)
                If name = "Grid.Row" Then
                    CType(target, FrameworkElement).Row = a.Value
                ElseIf ev IsNot Nothing Then
                    ev.AddEventHandler(target, [Delegate].CreateDelegate(ev.EventHandlerType, component, a.Value))
                ElseIf a.Value.StartsWith("{Binding ") Then
                    ' Only a TextBlock takes a binding here, and only as a plain property path;
                    ' Silverlight can bind any dependency property of any element.
                    CType(target, TextBlock).Binding = a.Value.Substring(9).TrimEnd("}"c)
                ElseIf p IsNot Nothing Then
                    ' The attribute text is assigned as is, without the type conversion the XAML
                    ' parser performs, so only String properties can be set this way.
                    p.SetValue(target, a.Value)
                End If
            Next
            For Each e In x.Elements().Where(Function(c) Not c.Name.LocalName.Contains("."))
                Dim child = CType(Activator.CreateInstance(Type.GetType("System.Windows.Controls." & e.Name.LocalName)), FrameworkElement)
                child.Parent = target
                CType(target, FrameworkElement).Children.Add(child)
                Fill(child, e, component)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Empty here, while Silverlight's StartupEventArgs also carries InitParams.
    ''' </summary>
    Public Class StartupEventArgs
        Inherits EventArgs
    End Class

    Public Class ApplicationUnhandledExceptionEventArgs
        Inherits EventArgs
        Public Property ExceptionObject As Exception
        Public Property Handled As Boolean
    End Class

    Public Class Deployment
        Public Shared ReadOnly Property Current As New Deployment
        Public ReadOnly Property Dispatcher As New Dispatcher
    End Class

    Public Class FrameworkElement
        Public Property Name As String
        Friend Parent As FrameworkElement
        Friend Row As String
        Friend ReadOnly Children As New List(Of FrameworkElement)
        Private Context As Object
        Private ContextSet As Boolean

        ' Inherited from the parent unless set on this element.
        Public Property DataContext As Object
            Get
                If ContextSet OrElse Parent Is Nothing Then Return Context
                Return Parent.DataContext
            End Get
            Set(value As Object)
                Context = value
                ContextSet = True
            End Set
        End Property

        Public Function FindName(name As String) As Object
            Return All().FirstOrDefault(Function(e) e.Name = name)
        End Function

        Friend Iterator Function All() As IEnumerable(Of FrameworkElement)
            Yield Me
            For Each c In Children
                For Each e In c.All()
                    Yield e
                Next
            Next
        End Function

        ' One line a row of text blocks; other children show themselves.
        Friend Overridable Sub Render(output As TextWriter)
            For Each cells In Children.GroupBy(Function(c) c.Row)
                If TypeOf cells.First() Is TextBlock Then
                    output.WriteLine(String.Join(" ", cells.Select(Function(t) CType(t, TextBlock).Text)))
                Else
                    For Each c In cells
                        c.Render(output)
                    Next
                End If
            Next
        End Sub
    End Class

End Namespace

Namespace Global.System.Windows.Controls

    Public Class UserControl
        Inherits FrameworkElement
    End Class

    Public Class Grid
        Inherits FrameworkElement
    End Class

    Public Class TextBlock
        Inherits FrameworkElement
        Friend Binding As String
        Private Value As String

        Public Property Text As String
            Get
                If Binding Is Nothing Then Return Value
                Return Convert.ToString(If(DataContext Is Nothing, "", CallByName(DataContext, Binding, CallType.Get)), Globalization.CultureInfo.InvariantCulture)
            End Get
            Set(value As String)
                Me.Value = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Carries no AddedItems or RemovedItems, unlike Silverlight's SelectionChangedEventArgs.
    ''' </summary>
    Public Class SelectionChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class ComboBox
        Inherits FrameworkElement
        Public Property ItemsSource As IEnumerable
        Public Property DisplayMemberPath As String
        Public Event SelectionChanged As EventHandler(Of SelectionChangedEventArgs)
        Private Selected As Object

        Public Property SelectedItem As Object
            Get
                Return Selected
            End Get
            Set(value As Object)
                Selected = value
                ' The event is raised on every set, even when the same item is set again, whereas
                ' Silverlight raises SelectionChanged only when the selection actually changes.
                RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs())
            End Set
        End Property

        ' The items numbered from 1, the selected one marked with *.
        Friend Overrides Sub Render(output As TextWriter)
            Dim n = 0
            For Each item In If(ItemsSource, {})
                n += 1
                output.WriteLine($"{If(item Is Selected, "*", " ")} {n}. {CallByName(item, DisplayMemberPath, CallType.Get)}")
            Next
        End Sub
    End Class

End Namespace

Namespace Global.System.Windows.Threading

    ' One thread's work queue and its SynchronizationContext: an exception that a work item
    ' leaves unhandled goes to Application.UnhandledException, as in the plug-in.
    Public Class Dispatcher
        Inherits SynchronizationContext
        Private ReadOnly Queue As New Queue(Of Action)
        Private Pending As Integer

        Public Sub BeginInvoke(d As [Delegate], ParamArray args() As Object)
            ' This returns nothing, where Silverlight's BeginInvoke returns a DispatcherOperation.
            Post(Sub(s) d.Method.Invoke(d.Target, BindingFlags.DoNotWrapExceptions, Nothing, args, Nothing), Nothing)
        End Sub

        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            SyncLock Queue
                Queue.Enqueue(Sub() d(state))
                Monitor.PulseAll(Queue)
            End SyncLock
        End Sub

        Public Overrides Sub OperationStarted()
            SyncLock Queue
                Pending += 1
            End SyncLock
        End Sub

        Public Overrides Sub OperationCompleted()
            SyncLock Queue
                Pending -= 1
                Monitor.PulseAll(Queue)
            End SyncLock
        End Sub

        ' Runs the queued work until nothing is queued or pending.
        Friend Sub RunUntilIdle()
            Do
                Dim work As Action
                SyncLock Queue
                    Do While Queue.Count = 0
                        If Pending = 0 Then Return
                        Monitor.Wait(Queue)
                    Loop
                    work = Queue.Dequeue()
                End SyncLock
                Try
                    work()
                Catch ex As Exception
                    Application.Current.Fail(ex)
                End Try
            Loop
        End Sub
    End Class

End Namespace

Namespace Global.System.Windows.Browser

    Public Class HtmlPage
        Public Shared ReadOnly Property Window As New HtmlWindow
    End Class

    ' There is no browser: the script is written to the host's output.
    Public Class HtmlWindow
        Friend Output As TextWriter

        Public Function Eval(code As String) As Object
            ' This returns Nothing whatever the script is, where Silverlight would run it in the
            ' page and return its result.
            Output.WriteLine(code)
            Return Nothing
        End Function
    End Class

End Namespace

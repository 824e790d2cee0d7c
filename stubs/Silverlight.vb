' Stand-in for the Silverlight run-time and the browser plug-in that hosts it; there is neither here.
' Sub Main is the plug-in's part: it runs the Application subclass of the assembly at args(0) on the
' console, a line "click NAME" of standard input a click, until the input ends.
Imports System.ComponentModel
Imports System.Reflection

Public Class Application
    Public Property RootVisual As FrameworkElement
    Public Event Startup(sender As Object, e As StartupEventArgs)
    Public Event [Exit](sender As Object, e As EventArgs)
    Public Event UnhandledException(sender As Object, e As ApplicationUnhandledExceptionEventArgs)

    Protected Sub InitializeComponent()
        Xaml.Load(Me)
    End Sub

    Public Shared Sub Main(args As String())
        Dim type = Assembly.LoadFrom(args(0)).GetTypes().First(Function(t) t.IsSubclassOf(GetType(Application)))
        CType(Activator.CreateInstance(type), Application).Run()
    End Sub

    Private Sub Run()
        RaiseEvent Startup(Me, New StartupEventArgs())
        Print(RootVisual, "")
        Dim line = Console.ReadLine()
        Do While line IsNot Nothing
            Try
                CType(RootVisual.Find(line.Substring("click ".Length)), Telerik.Windows.Controls.RadRadioButton).OnClick()
            Catch ex As Exception
                Dim e As New ApplicationUnhandledExceptionEventArgs With {.ExceptionObject = ex}
                RaiseEvent UnhandledException(Me, e)
                If Not e.Handled Then Throw
            End Try
            Deployment.Current.Dispatcher.Run()
            Print(RootVisual, "")
            line = Console.ReadLine()
        Loop
        RaiseEvent [Exit](Me, EventArgs.Empty)
    End Sub

    Private Shared Sub Print(element As FrameworkElement, indent As String)
        Console.WriteLine(indent & element.ToString())
        element.Children.ForEach(Sub(child) Print(child, indent & "  "))
    End Sub
End Class

Public Class StartupEventArgs
    Inherits EventArgs
End Class

Public Class ApplicationUnhandledExceptionEventArgs
    Inherits EventArgs
    Public Property ExceptionObject As Exception
    Public Property Handled As Boolean
End Class

Public Class RoutedEventArgs
    Inherits EventArgs
End Class

Public Class Deployment
    Public Shared ReadOnly Property Current As New Deployment()
    Public ReadOnly Property Dispatcher As New Threading.Dispatcher()
End Class

' An element of the page; its DataContext is its parent's unless it is set.
Public Class FrameworkElement
    Private _DataContext As Object
    Private Source As INotifyPropertyChanged
    Private ReadOnly Bindings As New Dictionary(Of PropertyInfo, String)
    Friend Parent As FrameworkElement
    Friend ReadOnly Children As New List(Of FrameworkElement)
    Public Property Name As String

    Protected Sub InitializeComponent()
        Xaml.Load(Me)
    End Sub

    Public Property DataContext As Object
        Get
            Return If(_DataContext, Parent?.DataContext)
        End Get
        Set(value As Object)
            _DataContext = value
            UpdateBindings()
        End Set
    End Property

    Friend Function Find(name As String) As FrameworkElement
        If Me.Name = name Then Return Me
        Return Children.Select(Function(child) child.Find(name)).FirstOrDefault(Function(found) found IsNot Nothing)
    End Function

    ' Binds the property one way to the path of the DataContext.
    Friend Sub Bind(target As PropertyInfo, path As String)
        Bindings(target) = path
        UpdateBindings()
    End Sub

    Private Sub UpdateBindings()
        If Source IsNot Nothing Then RemoveHandler Source.PropertyChanged, AddressOf SourceChanged
        Source = TryCast(DataContext, INotifyPropertyChanged)
        If Source IsNot Nothing Then AddHandler Source.PropertyChanged, AddressOf SourceChanged
        If DataContext IsNot Nothing Then Refresh(Nothing)
        Children.ForEach(Sub(child) child.UpdateBindings())
    End Sub

    Private Sub SourceChanged(sender As Object, e As PropertyChangedEventArgs)
        Refresh(e.PropertyName)
    End Sub

    ' Sets the properties bound to the path; with none, all of them.
    Private Sub Refresh(path As String)
        For Each binding In Bindings.Where(Function(b) path Is Nothing OrElse b.Value = path)
            ' CallByName reads a single member, so a dotted path that Silverlight would follow
            ' fails here, and no value converter is applied.
            binding.Key.SetValue(Me, CallByName(DataContext, binding.Value, CallType.Get))
        Next
    End Sub

    Public Overrides Function ToString() As String
        Return (Me.GetType().Name & " " & Name).TrimEnd()
    End Function
End Class

' Builds a class's embedded .xaml onto its instance, as Silverlight's generated InitializeComponent does.
Friend Module Xaml
    Sub Load(instance As Object)
        Using stream = instance.GetType().Assembly.GetManifestResourceStream(instance.GetType().FullName & ".xaml")
            Build(instance, XElement.Load(stream), instance)
        End Using
    End Sub

    Private Sub Build(target As Object, element As XElement, instance As Object)
        For Each attribute In element.Attributes()
            Dim name = attribute.Name.LocalName, value = attribute.Value
            Dim [event] = target.GetType().GetEvent(name), [property] = target.GetType().GetProperty(name)
            If [event] IsNot Nothing Then
                [event].AddEventHandler(target, [Delegate].CreateDelegate([event].EventHandlerType, instance, value))
            ElseIf [property] IsNot Nothing AndAlso value.StartsWith("{Binding ") Then
                ' Everything after "{Binding " becomes the path, so options such as Mode=TwoWay,
                ' which Silverlight parses, stay inside the path here.
                CType(target, FrameworkElement).Bind([property], value.Substring("{Binding ".Length).TrimEnd("}"c))
            ElseIf [property] IsNot Nothing Then
                ' The attribute text is stored as the string itself. Silverlight's XAML parser
                ' would convert it to the property's type, so here only String or Object
                ' properties can be set this way.
                [property].SetValue(target, value)
            End If
        Next
        ' Property elements such as Grid.RowDefinitions, whose names hold a dot, are skipped here,
        ' while Silverlight applies them to their owner.
        For Each child In element.Elements().Where(Function(e) Not e.Name.LocalName.Contains("."))
            Dim created = CType(Activator.CreateInstance(GetType(Xaml).Assembly.GetTypes().First(Function(t) t.Name = child.Name.LocalName)), FrameworkElement)
            created.Parent = target
            created.Parent.Children.Add(created)
            Build(created, child, instance)
        Next
    End Sub
End Module

Namespace Controls

    Public Class UserControl
        Inherits FrameworkElement
    End Class

    Public Class Grid
        Inherits FrameworkElement
    End Class

End Namespace

Namespace Threading

    ' Queues calls; the host runs them after each input.
    Public Class Dispatcher
        Private ReadOnly Queue As New Queue(Of Action)

        Public Sub BeginInvoke(method As [Delegate], ParamArray args As Object())
            Queue.Enqueue(Sub() method.DynamicInvoke(args))
        End Sub

        Friend Sub Run()
            Do While Queue.Count > 0
                Queue.Dequeue().Invoke()
            Loop
        End Sub
    End Class

End Namespace

Namespace Browser

    Public Class HtmlPage
        Public Shared ReadOnly Property Window As New HtmlWindow()
    End Class

    ' There is no script engine here: Eval writes the script it is given to standard error.
    Public Class HtmlWindow
        Public Sub Eval(script As String)
            Console.Error.WriteLine(script)
        End Sub
    End Class

End Namespace

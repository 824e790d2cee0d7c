Imports System.IO
Imports Xunit

' One class: the host runs on the console, which is the whole process's.
Public Class AppTests

    ' Runs the application in the plug-in's host on the input; returns the button's lines and standard error.
    Private Shared Function Host(input As String) As (Buttons As String(), Errors As String)
        Dim output As New StringWriter(), errors As New StringWriter()
        Console.SetIn(New StringReader(input))
        Console.SetOut(output)
        Console.SetError(errors)
        System.Windows.Application.Main({GetType(SilverlightVBTest.App).Assembly.Location})
        Return (output.ToString().Split(vbLf).Where(Function(l) l.Contains("Percent")).Select(Function(l) l.Trim()).ToArray(), errors.ToString())
    End Function

    <Fact>
    Public Sub StartsCheckedAndEachClickFlipsIt()
        Dim checked = "RadRadioButton PercentRadioButton (o) Percent", unchecked = "RadRadioButton PercentRadioButton ( ) Percent"
        Assert.Equal({checked, unchecked, checked}, Host("click PercentRadioButton" & vbLf & "click PercentRadioButton").Buttons)
    End Sub

    <Fact>
    Public Sub UnhandledErrorIsReportedToThePageAndTheAppRunsOn()
        Dim result = Host("click Missing" & vbLf & "click PercentRadioButton")
        Assert.StartsWith("throw new Error(""Unhandled Error in Silverlight Application ", result.Errors)
        Assert.Equal("RadRadioButton PercentRadioButton ( ) Percent", result.Buttons.Last())
    End Sub

End Class

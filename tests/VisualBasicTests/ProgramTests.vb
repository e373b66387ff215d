' Runs each Visual Basic program through its entry point as built, with Enter on the console input.
' The tests swap the console, so they stay in one class and run one at a time.
Public Class ProgramTests

    Private Shared Function Run(assemblyName As String) As String
        Dim output As New StringWriter()
        Console.SetIn(New StringReader(Environment.NewLine))
        Console.SetOut(output)
        Assembly.Load(assemblyName).EntryPoint.Invoke(Nothing, Nothing)
        Return output.ToString()
    End Function

    <Fact>
    Public Sub GetBerReadsTheDeltaAndDrainsTheErrorQueue()
        Dim output As String = Run("AgilenN490xGetBER")
        Assert.Contains("EDs->Count: 1", output)
        Assert.Contains("BER-Delta: 0", output)
        Assert.Contains("ErrorQuery: 0, No error", output)
        Assert.Contains("Closing initialized driver...", output)
        Assert.DoesNotContain("Exception Error:", output)
    End Sub

    <Fact>
    Public Sub JitterToleranceTestPasses()
        Dim output As String = Run("App")
        Assert.Contains("Set Value = AgilentN490xJitterSearchEnumJTIF", output)
        Assert.Contains("Pass/Fail: True", output)
        Assert.Contains("Closing initialized driver...", output)
        Assert.DoesNotContain("Exception Error:", output)
    End Sub

End Class

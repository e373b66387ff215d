using System;
using System.IO;
using System.Reflection;
using Xunit;

/// <summary>
/// Runs each C# program through its entry point as built, with Enter on the console input. The tests
/// swap the console, so they stay in one class and run one at a time.
/// </summary>
public class ProgramTests
{
    static string Run(string assemblyName)
    {
        var output = new StringWriter();
        Console.SetIn(new StringReader(Environment.NewLine));
        Console.SetOut(output);
        Assembly.Load(assemblyName).EntryPoint.Invoke(null, new object[] { new string[0] });
        return output.ToString();
    }

    [Fact]
    public void BerDeltaReaderReadsTheDeltaAndDrainsTheErrorQueue()
    {
        string output = Run("BerDeltaReader");
        Assert.Contains("EDs->Count: 1", output);
        Assert.Contains("BER-Delta: 0", output);
        Assert.Contains("ErrorQuery: 0, No error", output);
        Assert.EndsWith("Press Enter to Exit ", output);
        Assert.DoesNotContain("Exception Error:", output);
    }

    [Fact]
    public void JitterCharacterizationPasses()
    {
        string output = Run("JitterMeasurement");
        Assert.Contains("Set Value = AgilentN490xJitterSearchAlgorithmAutomatic", output);
        Assert.Contains("Pass/Fail: True", output);
        Assert.Contains("Driver Closed.", output);
        Assert.DoesNotContain("Exception Error:", output);
    }
}

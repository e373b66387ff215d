// Stand-in for the N490x IVI-COM driver and the IVI shared components, which are Windows COM and
// can't be had here. It runs in simulation only and reaches no instrument; it holds just the members
// the programs call.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using Ivi.Driver.Interop;

namespace Ivi.Driver.Interop
{
    public interface IIviDriver
    {
        IviDriverUtility Utility { get; }
    }

    public class IviDriverUtility
    {
        // The instrument's error queue, oldest first; the simulated instrument's starts empty.
        readonly Queue<(int Code, string Message)> errors = new();

        /// <summary>
        /// ErrorQuery answers here even before Initialize or after Close, unlike an IVI driver,
        /// which reports that it is not initialized.
        /// </summary>
        public void ErrorQuery(ref int ErrorCode, ref string ErrorMessage)
        {
            (ErrorCode, ErrorMessage) = errors.TryDequeue(out var error) ? error : (0, "No error");
        }
    }
}

namespace Agilent.AgilentN490x.Interop
{
    public class AgilentN490x : IIviDriver
    {
        readonly AgilentN490xSystem system = new();
        readonly AgilentN490xCollection<IAgilentN490xED> eds = new(new() { ["ED1"] = new AgilentN490xED() });
        readonly AgilentN490xJitter jitter = new();

        public AgilentN490x() { Identity = new AgilentN490xIdentity(this); }

        public bool Initialized { get; private set; }
        public AgilentN490xIdentity Identity { get; }
        public IviDriverUtility Utility { get; } = new();
        public AgilentN490xSystem System => Connected(system);
        public AgilentN490xCollection<IAgilentN490xED> EDs => Connected(eds);
        public AgilentN490xJitter Jitter => Connected(jitter);

        // The instrument's own parts answer only once Initialize has connected.
        internal T Connected<T>(T part) =>
            Initialized ? part : throw new InvalidOperationException("The driver is not initialized: call Initialize first.");

        // OptionString holds comma-separated Name=Value pairs, names in any case.
        public void Initialize(string ResourceName, bool IdQuery, bool Reset, string OptionString)
        {
            bool simulate = OptionString.Split(',').Select(option => option.Split('='))
                .Any(pair => pair.Length == 2 && pair[0].Trim().Equals("Simulate", StringComparison.OrdinalIgnoreCase)
                    && bool.TryParse(pair[1], out bool on) && on);
            if (!simulate)
                throw new InvalidOperationException("No instrument can be reached at " + ResourceName + ": this driver runs with Simulate=true only.");
            Initialized = true;
        }

        public void Close() => Initialized = false;
    }

    public class AgilentN490xClass : AgilentN490x { }

    public class AgilentN490xIdentity(AgilentN490x driver)
    {
        public string Identifier => "AgilentN490x";
        public string Revision => "1.0 (simulation stand-in)";
        public string Description => "Stand-in for the N490x IVI-COM driver, simulation only";
        public string InstrumentModel => driver.Connected("N490x (simulated)");
        public string InstrumentFirmwareRevision => driver.Connected("simulated");
    }

    public class AgilentN490xSystem
    {
        public string SerialNumber => "SIMULATED";

        // Go runs to its end at once in simulation, so no operation is left to wait for.
        public void WaitForOperationComplete(int MaxTimeMilliseconds) { }
    }

    public class AgilentN490xCollection<T>(Dictionary<string, T> items)
    {
        public int Count => items.Count;
        public T this[string Name] =>
            items.TryGetValue(Name, out T item) ? item : throw new ArgumentException("Unknown name: " + Name, nameof(Name));
    }

    public interface IAgilentN490xED
    {
        AgilentN490xEDInput Input { get; }
    }

    public class AgilentN490xED : IAgilentN490xED
    {
        public AgilentN490xEDInput Input { get; } = new();
    }

    public class AgilentN490xEDInput
    {
        public AgilentN490xCollection<IAgilentN490xEDDataIn> DataIns { get; } = new(new() { ["EDDataIn1"] = new AgilentN490xEDDataIn() });
    }

    public interface IAgilentN490xEDDataIn
    {
        AgilentN490xEDMeasurement Measurement { get; }
    }

    public class AgilentN490xEDDataIn : IAgilentN490xEDDataIn
    {
        public AgilentN490xEDMeasurement Measurement { get; } = new();
    }

    public class AgilentN490xEDMeasurement
    {
        public AgilentN490xEDErrorRatio ErrorRatio { get; } = new();
    }

    public class AgilentN490xEDErrorRatio
    {
        const double SimulatedBitsPerSecond = 10e9;
        readonly Stopwatch sinceRead = Stopwatch.StartNew();

        // Errors over the bits compared since the previous read; the simulated signal is error-free.
        public double ReadDelta()
        {
            double bits = sinceRead.Elapsed.TotalSeconds * SimulatedBitsPerSecond, errors = 0;
            sinceRead.Restart();
            return bits > 0 ? errors / bits : 0;
        }
    }

    public enum AgilentN490xMeasurementEnum
    {
        AgilentN490xMeasurementJitterCharacterization,
        AgilentN490xMeasurementEnumJitterTolJ,
    }

    public enum AgilentN490xJitterSearchAlgorithmEnum
    {
        AgilentN490xJitterSearchAlgorithmAutomatic,
        AgilentN490xJitterSearchEnumJTIF,
    }

    public class AgilentN490xJitter
    {
        // Both kinds the programs ask for run as a jitter characterization measurement.
        public IAgilentN490xJCharacterizationMeasurement CreateMeasurement(AgilentN490xMeasurementEnum Measurement) =>
            new AgilentN490xJCharacterizationMeasurement();
    }

    public interface IAgilentN490xJCharacterizationMeasurement
    {
        AgilentN490xJitterSearchAlgorithmEnum SearchAlgorithm { get; set; }
        double TargetBERConfidence { get; set; }
        long NumberOfBits { get; set; }
        long NumberOfErrors { get; set; }
        double DUTRelaxTime { get; set; }
        void GenerateFrequencyList(double StartFrequency, double StopFrequency, int Points);
        void Go();
        bool Passed();
        void Close();
    }

    public class AgilentN490xJCharacterizationMeasurement : IAgilentN490xJCharacterizationMeasurement
    {
        readonly List<double> frequencies = new();
        bool? passed;

        public AgilentN490xJitterSearchAlgorithmEnum SearchAlgorithm { get; set; }
        public double TargetBERConfidence { get; set; }
        public long NumberOfBits { get; set; }
        public long NumberOfErrors { get; set; }
        public double DUTRelaxTime { get; set; }

        // Log spaced: each frequency is (stop/start)^(1/(points-1)) times the one before.
        public void GenerateFrequencyList(double StartFrequency, double StopFrequency, int Points)
        {
            if (Points < 2 || StartFrequency <= 0 || StopFrequency <= StartFrequency)
                throw new ArgumentException("A frequency list needs 2 or more points and 0 < start < stop.");
            double step = Math.Pow(StopFrequency / StartFrequency, 1.0 / (Points - 1));
            frequencies.Clear();
            frequencies.AddRange(Enumerable.Range(0, Points).Select(i => StartFrequency * Math.Pow(step, i)));
        }

        // A point passes when the errors in NumberOfBits bits stay within NumberOfErrors.
        public void Go()
        {
            if (frequencies.Count == 0)
                throw new InvalidOperationException("No frequency list: call GenerateFrequencyList before Go.");
            passed = frequencies.All(frequency => CountErrors(frequency, NumberOfBits) <= NumberOfErrors);
        }

        // The simulated device under test is error-free at every frequency.
        static long CountErrors(double frequency, long bits) => 0;

        public bool Passed() => passed ?? throw new InvalidOperationException("The measurement has not run: call Go first.");

        public void Close()
        {
            frequencies.Clear();
            passed = null;
        }
    }
}

using System;
using System.Linq;

using Agilent.AgilentN490x.Interop;

namespace MeasApp
{
    class JitterMeasurement
    {
        /// <summary>
        /// COM interop drivers are used from a single-threaded apartment, so Main keeps this
        /// attribute.
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            AgilentN490x n4903;

            // The following code initializes the IVI-COM driver and performs the Jitter Characterization Measurement.
            // An exception error in the console is thrown if any instrument errors are detected.
            
            n4903 = new AgilentN490x();

            try
            {
                // Identify the IVI-COM driver (instrument)
                Console.WriteLine("Identifier: " + n4903.Identity.Identifier);

                // Initialize
                // For this example, use Simulate means because we want to run it stand-alone (without an instrument)
                Console.Write("\nInitializing...");
                // The two false arguments skip the ID query and the reset, and "simulate=true"
                // lets the driver run without hardware attached.
                n4903.Initialize("TCPIP1::instrument-host.example::inst0::INSTR", false, false, "simulate=true");
                Console.Write("Done.\n\n");

                // Identify information
                Console.WriteLine("InstrumentModel:  " + n4903.Identity.InstrumentModel);
                Console.WriteLine("FirmwareRevision: " + n4903.Identity.InstrumentFirmwareRevision);
                Console.WriteLine("Serial#: " + n4903.System.SerialNumber.ToString() + "\n");

                // Jitter Characterization
                // ----------------------------------------------------
                IAgilentN490xJCharacterizationMeasurement n4903_jCharMeas;

                // Configure a Jitter Characterization measurement
                n4903_jCharMeas = (IAgilentN490xJCharacterizationMeasurement)n4903.Jitter.CreateMeasurement(AgilentN490xMeasurementEnum.AgilentN490xMeasurementJitterCharacterization);
                n4903_jCharMeas.SearchAlgorithm = AgilentN490xJitterSearchAlgorithmEnum.AgilentN490xJitterSearchAlgorithmAutomatic;
                Console.WriteLine("Set Value = "+AgilentN490xJitterSearchAlgorithmEnum.AgilentN490xJitterSearchAlgorithmAutomatic);
                n4903_jCharMeas.TargetBERConfidence = 0.93;
                // Together with NumberOfErrors this fixes a ratio of 1123000000 / 1123 = 1,000,000
                // bits per error.
                n4903_jCharMeas.NumberOfBits = 1123000000;
                n4903_jCharMeas.NumberOfErrors = 1123;
                n4903_jCharMeas.DUTRelaxTime = 1;  // DUT requires 1 seconds of "relaxing time" between test frequencies.
                // Log spacing means each point is about 500^(1/49) ≈ 1.135 times the previous one.
                n4903_jCharMeas.GenerateFrequencyList(10000, 5000000, 50);    // Sweep from 10kHz to 5MHz with 50 log points.

                // Run the jitter characterization measurement
                n4903_jCharMeas.Go();

                // Wait for end of the jitter characterization measurement
                n4903.System.WaitForOperationComplete(10000); // Timout in milliseconds.

                // Query the results as "Pass" or "Fail"
                Console.WriteLine("Pass/Fail: " + n4903_jCharMeas.Passed());

                // Close the test
                n4903_jCharMeas.Close();
                
            }
            catch (Exception ex)
            {
                // The Initialized guard keeps Close from running on a driver that never
                // initialized or has already been closed.
                if (n4903.Initialized == true) { n4903.Close(); }           // On Error, close the instrument
                Console.WriteLine("\nException Error:\n  " + ex.Message);
            }

             // Both paths reach this line, so after a failure it only closes again if Initialized
             // still reports true.
             if (n4903.Initialized == true) { n4903.Close(); }              // Close the instrument

             Console.Write("\nDriver Closed.\n\nPress Enter to Exit ");
             // This keeps the console window open until Enter is pressed.
             Console.ReadLine();
        }
    }
}

/*
 * Opens the instrument driver in simulation mode, prints identity details and the ED count, reads
 * one error ratio delta from input EDDataIn1 of ED1, then drains the instrument error queue before
 * closing.
 */
using System;

class BerDeltaReader
{
	[STAThread]
	static void Main(string[] args)
	{
		Agilent.AgilentN490x.Interop.AgilentN490x driver = new Agilent.AgilentN490x.Interop.AgilentN490xClass();

		try
		{
			Console.WriteLine("Identifier: " + driver.Identity.Identifier);
			driver.Initialize("TCPIP1::bert-host.example::inst0::INSTR", false, false, "simulate=true");

			Console.WriteLine("InstrumentModel:  " + driver.Identity.InstrumentModel);
			Console.WriteLine("FirmwareRevision: " + driver.Identity.InstrumentFirmwareRevision);

			Agilent.AgilentN490x.Interop.IAgilentN490xED ed;
			Agilent.AgilentN490x.Interop.IAgilentN490xEDDataIn edDataIn;

			long count = driver.EDs.Count;
			Console.WriteLine("EDs->Count: " + count.ToString());

			ed = driver.EDs["ED1"];
			edDataIn = ed.Input.DataIns["EDDataIn1"];

			double curBerDelta = edDataIn.Measurement.ErrorRatio.ReadDelta();
			Console.WriteLine("BER-Delta: " + curBerDelta.ToString());

			// Any nonzero seed makes the loop query at least once; it stops when ErrorQuery
			// returns code 0.
			int code = 999;
			string mes = "";

			Console.WriteLine();
			while (code != 0)
			{
				driver.Utility.ErrorQuery(ref code, ref mes);
				Console.WriteLine("ErrorQuery: {0}, {1}", code, mes);
			}
		}
		catch (System.Exception Ex)
		{
			Console.WriteLine("\nException Error:\n  " + Ex.Message);    
		}

		// Because the catch swallows exceptions, this still runs after a failure, and the
		// Initialized check skips Close when Initialize never succeeded.
		if (driver.Initialized) driver.Close();

		Console.Write("\nPress Enter to Exit ");
		Console.ReadLine();
	}
}

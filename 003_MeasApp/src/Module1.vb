' Reads driver identity strings, opens a simulated instrument session, configures and runs a
' jitter tolerance measurement, then prints whether it passed. An exception anywhere in the Try
' block is printed, and the driver is closed afterwards only if initialization succeeded.
Imports Agilent.AgilentN490x.Interop

Namespace MeasApp
Module Module1

	Sub Main()

		Dim driver As AgilentN490xClass = New AgilentN490xClass
        Dim Meas As IAgilentN490xJCharacterizationMeasurement
		
		Try
			' Repeat the values queries performed in the IviDriver test program
			Console.WriteLine("Identifier:  " + driver.Identity.Identifier)
			Console.WriteLine("Revision: " + driver.Identity.Revision)
			Console.WriteLine("Description: " + driver.Identity.Description)

            ' Simulate=true in the option string runs the session without real hardware; the two
            ' False arguments are the IVI ID-query and reset flags.
            driver.Initialize("TCPIP1::bert-host.example::inst0::INSTR", False, False, "QueryInstrStatus=true, Simulate=true")

			' Read a select set of values
			Console.WriteLine("InstrumentModel: " + driver.Identity.InstrumentModel)
			Console.WriteLine("FirmwareRevision: " + driver.Identity.InstrumentFirmwareRevision)

            Console.WriteLine("Serial#: " & driver.System.SerialNumber.ToString)
            Console.WriteLine()

            ' test a Jitter Tolerance Test
            Meas = driver.Jitter.CreateMeasurement(Agilent.AgilentN490x.Interop.AgilentN490xMeasurementEnum.AgilentN490xMeasurementEnumJitterTolJ)

            Meas.SearchAlgorithm = AgilentN490xJitterSearchAlgorithmEnum.AgilentN490xJitterSearchEnumJTIF
            Console.WriteLine("Set Value = " & AgilentN490xJitterSearchAlgorithmEnum.AgilentN490xJitterSearchEnumJTIF.ToString)

            Meas.TargetBERConfidence = 0.93
            Meas.NumberOfBits = 1.123e+9
            Meas.NumberOfErrors = 1123
            Meas.DUTRelaxTime = 1

            Meas.GenerateFrequencyList(10000, 5000000, 50)

            Meas.Go()

            ' Passed is queried only after this wait returns, so the result reflects the finished
            ' run.
            driver.System.WaitForOperationComplete(10000)

            Console.WriteLine("Pass/Fail: " & Meas.Passed().ToString)

            Meas.Close()

		Catch ex As System.Exception
			Console.WriteLine()
			Console.WriteLine("Exception Error:")
			Console.WriteLine("  " & ex.Message)
		End Try

		' close the driver
		If driver.Initialized Then
			Console.WriteLine()
			Console.WriteLine("Closing initialized driver...")
            driver.Close()
		End If

		Console.WriteLine()
		Console.Write("Done - Press Enter to Exit ")
		' Waits for Enter so the console output stays visible.
		Console.ReadLine()

	End Sub

End Module
End Namespace

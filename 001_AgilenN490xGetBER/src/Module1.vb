' Creates an N490x driver, prints its identity, and initializes it against one resource with an
' options string that turns on simulation. It then reports how many EDs exist and reads the
' error-ratio delta from the data input EDDataIn1 of ED1. Finally it drains the instrument error
' queue. Any exception is reported once, and the driver is closed only if initialization
' succeeded.
Imports Ivi
Imports Ivi.Driver.Interop
Imports System.Runtime.InteropServices.Marshal
Imports Agilent.AgilentBert.Interop
Imports Agilent.AgilentN490x.Interop


Module Module1

    Sub Main()

        ' declare new driver
        Dim agDrvr As AgilentN490xClass
        agDrvr = New AgilentN490xClass

        Try

            ' These identity strings are read before Initialize, so they describe the driver
            ' rather than an instrument.
            System.Console.Write("Identifier:  " + agDrvr.Identity.Identifier)
            System.Console.WriteLine("  Revision: " + agDrvr.Identity.Revision)
            System.Console.WriteLine("Description: " + agDrvr.Identity.Description)

            ' initialize the driver
            agDrvr.Initialize("TCPIP1::instrument-01.example::inst0::INSTR", False, False, "QueryInstrStatus=true, Simulate=true")
            System.Console.Write("InstrumentModel: " + agDrvr.Identity.InstrumentModel)
            System.Console.Write("  FirmwareRevision: " + agDrvr.Identity.InstrumentFirmwareRevision)
            System.Console.WriteLine("  Serial#: " + agDrvr.System.SerialNumber)

            Dim edIn As IAgilentN490xED
            Dim datainIn As IAgilentN490xEDDataIn

            Dim n As Long
            n = agDrvr.EDs.Count
            System.Console.WriteLine("EDs->Count: " & n.ToString())

            edIn = agDrvr.EDs.Item("ED1")
            datainIn = edIn.Input.DataIns.Item("EDDataIn1")
            Dim meas As Double
            meas = datainIn.Measurement.ErrorRatio.ReadDelta
            System.Console.WriteLine("BER-Delta: " & meas.ToString)

            ReadInstrumentError(agDrvr)

        Catch ex As Exception
            System.Console.WriteLine()
            System.Console.WriteLine("Exception Error:")
            System.Console.WriteLine("  " + ex.Message)
        End Try

        ' This check sits outside the Try, so cleanup runs after an exception too, but Close is
        ' called only when Initialize succeeded.
        If agDrvr.Initialized Then
            ' close the driver
            System.Console.WriteLine()
            System.Console.WriteLine("Closing initialized driver...")
            agDrvr.Close()
        End If

        System.Console.WriteLine()
        System.Console.Write("Done - Press Enter to Exit ")
        System.Console.ReadLine()

    End Sub

    Sub ReadInstrumentError(ByVal agDrvr As IIviDriver)

        'Read error queue, display
        Dim num As Object
        Dim errorMessage As Object
        ' Any nonzero seed makes the loop body run at least once.
        num = 999
        errorMessage = Nothing

        System.Console.WriteLine()
        ' The loop ends only when ErrorQuery sets the code to 0, so every queued error is printed.
        Do While num <> 0
            agDrvr.Utility.ErrorQuery(num, errorMessage)
            ' This prints before the condition is rechecked, so the last line shown is the code 0
            ' entry.
            System.Console.WriteLine("ErrorQuery: {0}, {1}", num, errorMessage)
        Loop

    End Sub

End Module

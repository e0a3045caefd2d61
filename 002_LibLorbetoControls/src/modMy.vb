''' <summary>
''' Holds shared Computer and ConsoleApplicationBase instances for the library's code.
''' </summary>
Friend Module modMy

    Public MyComputer As New Microsoft.VisualBasic.Devices.Computer()
    Public MyApplication As New Microsoft.VisualBasic.ApplicationServices.ConsoleApplicationBase()

End Module

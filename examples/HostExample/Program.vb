' Plays the host program's part: it creates the adapter's COM classes as the host would and calls them.
' Start the device stand-in first (it listens on 127.0.0.1:8999), then this program.
Imports BCStoBM3Adapter

Module Program

    Sub Main()
        ' Bridgemate 3 communicator (008) over TCP to the device on port 8999
        Dim communicator = New ComCommunicatorFactory2().GetTcpCommunicator()
        Console.WriteLine($"Adapter version: {communicator.GetVersionInfo()}")
        Console.WriteLine($"Connect: {communicator.Connect()} {communicator.LastError}")
        Dim info = communicator.GetServerInfo()
        If info IsNot Nothing Then
            Console.WriteLine($"Server version {info.ServerVersion}, protocol {info.CommandVersion}, hardware {info.HardwareVersion}")
        End If
        Console.WriteLine($"Heartbeat: {communicator.Heartbeat()}")
        For Each table In communicator.GetTables()
            Console.WriteLine($"Table {table.SectionLetters}{table.TableNumber}")
        Next
        For Each item In communicator.GetNewEventQueueItems()
            Console.WriteLine($"Event {item.Id}: {item.Type} at table {item.SectionLetters}{item.TableNumber}")
        Next
        Dim settings As New Scripting.Dictionary()
        settings("ShowResults") = "True"
        Console.WriteLine($"Settings passed through: {ComCommunicator2.ConvertSettings(ComCommunicator2.ConvertSettings(settings)).Count}")
    End Sub

End Module

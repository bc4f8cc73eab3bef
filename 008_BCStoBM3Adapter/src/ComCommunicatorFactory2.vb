Imports System.Runtime.InteropServices
Imports BellaLin.Bridgemate3.Client
Imports BellaLin.Bridgemate3.Infrastructure.Interfaces

''' <summary>
''' Communicator factory to make tcp/usb Bridgemate3 communicators available for com clients.
''' </summary>
<ComClass(ComCommunicatorFactory2.ClassId, ComCommunicatorFactory2.InterfaceId, ComCommunicatorFactory2.EventsId)>
<ComVisible(True)>
Public Class ComCommunicatorFactory2

    ''' <summary>
    ''' The clsid of this class = guid of this class
    ''' </summary>
    Public Const ClassId As String = "C147F747-80E8-4F39-9544-407111EF7BE5"

    ''' <summary>
    ''' The _clssid = guid of the default interface created from newclass.vb
    ''' </summary>
    Public Const InterfaceId As String = "4A13D82A-D30F-4FA5-9866-ABAA8047F755"

    ''' <summary>
    ''' The default events id of the class. Does not realy have any events but suppress a
    ''' interop type dll warning.
    ''' </summary>
    Public Const EventsId As String = "99A3165D-DC2A-4074-A719-5C96BA72AAE9"

    ''' <summary>
    ''' Creates and returns a tcp communicator.
    ''' </summary>
    Function GetTcpCommunicator() As ComCommunicator2
        '- Create a BM3 and a ComCommunicator instance
        Dim bm3 As New BM3(New Bm3TCPService(8999))
        ' Each call creates its own TCP service on port 8999 and its own BM3, so nothing is shared
        ' between calls.
        Return New ComCommunicator2(bm3)
    End Function

    ''' <summary>
    ''' Creates and returns a usb communicator.
    ''' </summary>
    Function GetUsbCommunicator() As ComCommunicator2
        '- Create a BM3 and a ComCommunicator instance
        Try
            ' Runs on every call before Instance is read. A failure here also ends in Nothing.
            Bm3USBDotNetService.Dispose()
            Dim bm3 As New BM3(Bm3USBDotNetService.Instance)
            Return New ComCommunicator2(bm3)
        Catch e As Exception
            ' COM clients get Nothing with no exception detail, so callers must test the result
            ' for Nothing before use.
            Return Nothing
        End Try
    End Function

End Class

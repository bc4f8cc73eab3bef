Imports System.Runtime.InteropServices
Imports NLog
Imports BellaLin.Bridgemate3.Client
Imports BellaLin.Bridgemate3.Infrastructure.Models
Imports BellaLin.Bridgemate3.Infrastructure


Partial Public Class ComHostCommander

    ''' <summary>
    ''' Turns WifiModule of the Bridgemate on and off.
    ''' </summary>
    ''' <param name="mode">Whether to switch the module on or off.</param>
    ''' <returns>Whether it worked or not.</returns>
    Public Function WifiPower(mode As Enums.ComWifiPowerMode) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(WifiPower)}({NameOf(mode)}:={mode})")
        ' The mode is passed by its underlying value: Off, client mode and access point mode.
        Return ExecuteAsync(Function() _bm3.WifiPower(mode)).Result
    End Function

    ''' <summary>
    ''' Set the network config to be used when operating as Wifi Access Point.
    ''' All values are specified as integers. To translate an IPv4 address to an integer you can generate its IPv4 number
    ''' using the following algorithm:
    ''' IPv4Number = ( 256^0 * (IPv4 Address Octet 4) + 256^1 * (IPv4 Address Octet 3) + 256^2 * (IPv4 Address Octet 2) +
    ''' 256^3 * (IPv4 Address Octet 1) )
    ''' In long hand:
    ''' netIPv4Number = ( ( 1 * ipOctet4 ) +
    '''                                ( 256 * ipOctet3 ) +
    '''                                ( 65536 * ipOctet2 ) +
    '''                                ( 16777216 * ipOctet1 ) )
    '''
    ''' For example, an IPv4 Address of "172.24.112.89" is translated to 2887282777 as follows:
    '''
    ''' netIPv4Number = ( ( 1 * 89 ) +
    '''                                ( 256 * 112 ) +
    '''                                ( 65536 * 24 ) +
    '''                                ( 16777216 * 172 ) )
    '''
    ''' netIPv4Number = ( ( 89 ) +
    '''                                ( 28672 ) +
    '''                                ( 1572864 ) +
    '''                                ( 2885681152 ) )
    '''
    ''' netIPv4Number = 2887282777
    ''' </summary>
    ''' <param name="accesspointName"></param>
    ''' <param name="password"></param>
    ''' <param name="authenticationType"></param>
    ''' <param name="netIp"></param>
    ''' <param name="netMask"></param>
    ''' <param name="netDefaultGateway"></param>
    ''' <returns></returns>
    Public Function SetWifiNetworkConfig(
                            accesspointName As String,
                            password As String,
                            Optional authenticationType As Enums.ComAuthenticationType = Enums.ComAuthenticationType.WPA,
                            Optional netIp As Integer = 0,
                            Optional netMask As Integer = 0,
                            Optional netDefaultGateway As Integer = 0) As Enums.ComCommunicationResult
        ' The password is masked so it never reaches the log. The other values are logged as
        ' given.
        DebugLogger.Debug(
            $"{NameOf(SetWifiNetworkConfig)}" +
            $"({NameOf(accesspointName)}:='{accesspointName}', " +
            $"{NameOf(password)}:='***', " +
            $"{NameOf(authenticationType)}:={authenticationType}, " +
            $"{NameOf(netIp)}:={netIp}, " +
            $"{NameOf(netMask)}:={netMask}, " +
            $"{NameOf(netDefaultGateway)}:={netDefaultGateway})")
        Return ExecuteAsync(Function() _bm3.SetNetworkConfigAsync(accesspointName, password, authenticationType,
                                                                  netIp, netMask, netDefaultGateway)).Result
    End Function


    ''' <summary>
    ''' Asks Bridgemate to connect to a Wifi network that is configured.
    ''' </summary>
    ''' <param name="accessPointName">AccessPointName</param>
    ''' <returns></returns>
    Public Function WifiConnect(accessPointName As String) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(WifiConnect)}({NameOf(accessPointName)}:='{accessPointName}')")
        Return ExecuteAsync(Function() _bm3.WifiConnectAsync(accessPointName)).Result
    End Function

    ''' <summary>
    ''' Retrieves a list of Wifi Networks that are currently configured in the WifiModule.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetConfiguredNetworks() As String()
        DebugLogger.Debug($"{NameOf(GetConfiguredNetworks)}()")
        ' Not wrapped in ExecuteAsync or GetAsync, so LastError and LastErrorCode keep the
        ' previous call's values. A failure surfaces as an exception from .Result.
        Return _bm3.GetConfiguredNetworksAsync().Result.ToArray()
    End Function

    ''' <summary>
    ''' Tells the WifiModule to remove a network from its configuration.
    ''' </summary>
    ''' <param name="accessPointName"></param>
    ''' <returns></returns>
    Public Function ForgetNetwork(accessPointName As String) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(ForgetNetwork)}({NameOf(accessPointName)}:='{accessPointName}')")
        Return ExecuteAsync(Function() _bm3.WifiForgetAsync(accessPointName)).Result
    End Function


    ''' <summary>
    ''' Disconnects Bridgemate from a Wifi Network
    ''' </summary>
    ''' <returns></returns>
    Public Function WifiDisconnect() As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(WifiDisconnect)}()")
        Return ExecuteAsync(Function() _bm3.WifiDisconnectAsync()).Result
    End Function

    ''' <summary>
    ''' Retrieves the information about the Network Bridgemate is currently connected to.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetCurrentWifiNetworkConnectionInfo() As ComCurrentWifiNetworkInfo
        DebugLogger.Debug($"{NameOf(GetCurrentWifiNetworkConnectionInfo)}()")
        Dim result = GetAsync(Function() _bm3.GetCurrentWifiNetworkInfo()).Result
        ' The payload check runs before the result code, so a missing payload is always reported
        ' as ValidationFailed and LastError takes the reply text, whatever Item1 held.
        If result.Item3 Is Nothing Then
            HandleError((BM3Infrastructure.Enums.CommunicationResult.ApiReplyValidationError, result.Item2))
            Return New ComCurrentWifiNetworkInfo
        End If
        If result.Item1 <> BM3Infrastructure.Enums.CommunicationResult.Executed Then
            HandleError((result.Item1, result.Item2))
            Return New ComCurrentWifiNetworkInfo
        End If
        Return New ComCurrentWifiNetworkInfo(result.Item3)
    End Function

    ''' <summary>
    ''' Tells WifiModule to start scanning for Wifi Networks
    ''' </summary>
    ''' <param name="durationInSeconds">Number of seconds to scan. If omitted, it defaults to the API-default.</param>
    ''' <returns></returns>
    Public Function StartWifiScanning(Optional durationInSeconds As Byte = Nothing) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(StartWifiScanning)}({NameOf(durationInSeconds)}:={durationInSeconds})")
        ' An omitted duration arrives as 0 and is sent as no duration, so the API default applies.
        Return ExecuteAsync(Function() _bm3.StartWifiScanAsync(durationInSeconds.ToNullable())).Result
    End Function

    ''' <summary>
    ''' Tells WifiModule to stop scanning for Wifi Networks
    ''' </summary>
    ''' <returns></returns>
    Public Function StopWifiScanning() As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(StopWifiScanning)}()")
        Return ExecuteAsync(Function() _bm3.StopWifiScanAsync()).Result
    End Function

    ''' <summary>
    ''' Retrieves a list of network that are visible to the Bridgemate
    ''' </summary>
    ''' <returns></returns>
    Public Function GetWifiScanResults() As ComWifiData()
        DebugLogger.Debug($"{NameOf(GetWifiScanResults)}()")
        ' This method bypasses ExecuteAsync, so errors are cleared here. An exception from the
        ' call below is not caught and reaches the caller through .Result.
        ClearErrors()
        Dim bm3result = _bm3.GetWifiScanResultsAsync().Result
        ' Every non-Executed result maps to Error here, unlike HandleError. The empty array
        ' returned on failure looks the same as a scan that found nothing, so callers must check
        ' LastErrorCode.
        If bm3result.Item1 <> BM3Infrastructure.Enums.CommunicationResult.Executed Then
            Select Case bm3result.Item1
                Case BM3Infrastructure.Enums.CommunicationResult.ServerErrorMessage
                    LastError = $"Server responded with errormessage."
                    ErrorLogger.Error(LastError)
                    DebugLogger.Error(LastError)
                    LastErrorCode = Enums.ComCommunicationResult.Error
                Case BM3Infrastructure.Enums.CommunicationResult.UnknownResponse
                    LastError = "Error while scanning for Wifi networks."
                    ErrorLogger.Error(LastError)
                    DebugLogger.Error(LastError)
                    LastErrorCode = Enums.ComCommunicationResult.Error
                Case Else
                    LastError = $"Unknown response while scanning for Wifi networks."
                    ErrorLogger.Error(LastError)
                    DebugLogger.Error(LastError)
                    LastErrorCode = Enums.ComCommunicationResult.Error
            End Select
            Return New List(Of ComWifiData)().ToArray
        End If
        DebugLogger.Debug($"{bm3result.Item2.Count} access points found.")

        ' Each scan tuple maps to one ComWifiData, keeping the order in which the device returned
        ' them.
        Return (From item In bm3result.Item2
                Select New ComWifiData(item.Item1, item.Item2, item.Item3)).ToArray()
    End Function


    ''' <summary>
    ''' Writes the given message to the log.
    ''' </summary>
    ''' <returns></returns>
    Public Function DoLog(message As String) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(DoLog)}({NameOf(message)}:='{message}')")
        Return ExecuteAsync(Function() _bm3.DoLog(message)).Result
    End Function

    ''' <summary>
    ''' Puts given BarCategories into the BarCategories database.
    ''' </summary>
    ''' <param name="categories"></param>
    ''' <returns></returns>
    Public Function PutBarCategory(ByRef categories As ComBarCategory()) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(PutBarCategory)}({NameOf(categories)}.Count:={categories.Length})")
        ' The CByte and CUShort conversions run during ToList, outside ExecuteAsync. A CategoryId
        ' above 255 or a SortOrder above 65535 throws OverflowException to the caller, and
        ' LastError is not set.
        Dim bm3Cats = (From c In categories
                       Select New BarCategoryModel With {
                            .CategoryId = CByte(c.CategoryId),
                            .SortOrder = CUShort(c.SortOrder),
                            .CategoryName = c.CategoryName}).ToList
        Return ExecuteAsync(Function() _bm3.PutBarCategoryAsync(bm3Cats)).Result
    End Function

    ''' <summary>
    ''' Gets BarCategories to be displayed on the currently visible number. If no CategoryId is given, returns all known
    ''' categories.
    ''' </summary>
    ''' <param name="CategoryId"></param>
    ''' <returns></returns>
    Public Function GetBarCategory(Optional CategoryId As Integer = Nothing) As ComBarCategory()
        DebugLogger.Debug($"{NameOf(GetBarCategory)}({NameOf(CategoryId)}:={CategoryId})")
        ' An omitted CategoryId arrives as 0 and is sent as no id, which asks for all categories.
        ' Because the conversion is inside the lambda, a value above 255 is caught by GetAsync and
        ' LastError is set.
        Dim result = GetAsync(Function() _bm3.GetBarCategoryAsync(CatchNull(Of Byte)(CategoryId))).Result
        ' A missing payload means GetAsync caught an exception and has set the error. A refused or
        ' failed request also yields an empty array, with its code in LastErrorCode.
        If result.Item3 Is Nothing Then
            Return {}
        End If
        If result.Item1 <> BM3Infrastructure.Enums.CommunicationResult.Executed Then
            HandleError((result.Item1, result.Item2))
            Return {}
        End If
        Return (From cat In result.Item3
                Select New ComBarCategory(cat)).ToArray()
    End Function

    ''' <summary>
    ''' Deletes a CategoryId from the Database.
    ''' </summary>
    ''' <param name="CategoryId"></param>
    ''' <returns></returns>
    Public Function DeleteBarCategory(Optional CategoryId As Integer = Nothing) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(DeleteBarCategory)}({NameOf(CategoryId)}:={CategoryId})")
        Return ExecuteAsync(Function() _bm3.DeleteBarCategoryAsync(CatchNull(Of Byte)(CategoryId))).Result
    End Function

    ''' <summary>
    ''' Puts given BarItem into BarItems database.
    ''' </summary>
    ''' <param name="items"></param>
    ''' <returns></returns>
    Public Function PutBarItem(ByRef items As ComBarItem()) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(PutBarItem)}({NameOf(items)}.Count:={items.Length})")
        ' As in PutBarCategory, the conversions happen before ExecuteAsync. Ids must be 0 to 255
        ' and SortOrder 0 to 65535, or an OverflowException escapes uncaught.
        Dim bm3items = (From i In items
                        Select New BarItemModel With {
                            .ItemId = CByte(i.ItemId),
                            .CategoryId = CByte(i.CategoryId),
                            .SortOrder = CUShort(i.SortOrder),
                            .Price = i.Price,
                            .ItemName = i.ItemName}).ToList
        Return ExecuteAsync(Function() _bm3.PutBarItemAsync(bm3items)).Result
    End Function

    ''' <summary>
    ''' Gets BarItem(s) that are for a given category. If not entering a CategoryId, retrieves BarItems for all categories.
    ''' If entering a BarId, attempts to retrieves the item that match the given BarId in the given CategoryId (or, if no
    ''' CategoryId was entered, the given BarId in all categories).
    ''' </summary>
    ''' <param name="CategoryId"></param>
    ''' <param name="ItemId"></param>
    ''' <returns></returns>
    Public Function GetBarItem(Optional CategoryId As Integer = Nothing, Optional ItemId As Integer = Nothing) As _
        ComBarItem()

        DebugLogger.Debug($"{NameOf(GetBarItem)}({NameOf(CategoryId)}:={CategoryId}, {NameOf(ItemId)}:={ItemId})")
        Dim result = GetAsync(Function() _bm3.GetBarItemAsync(CatchNull(Of Byte)(CategoryId), CatchNull(Of Byte)(ItemId))).Result
        If result.Item3 Is Nothing Then
            Return {}
        End If
        If result.Item1 <> BM3Infrastructure.Enums.CommunicationResult.Executed Then
            HandleError((result.Item1, result.Item2))
            Return {}
        End If
        Return (From cat In result.Item3
                Select New ComBarItem(cat)).ToArray()
    End Function

    ''' <summary>
    ''' Deletes a BarItem from the database. If not specifying CategoryId, it is assumed to be from all categories.
    ''' </summary>
    ''' <param name="ItemId"></param>
    ''' <param name="CategoryId"></param>
    ''' <returns></returns>
    Public Function DeleteBarItem(Optional ItemId As Integer = Nothing, Optional CategoryId As Integer = Nothing) As _
        Enums.ComCommunicationResult

        DebugLogger.Debug($"{NameOf(DeleteBarItem)}({NameOf(ItemId)}:={ItemId}, {NameOf(CategoryId)}:={CategoryId})")
        ' Both conversions sit inside the lambda, so an out-of-range id is caught by ExecuteAsync
        ' and returned as Error with the overflow message. An omitted id is sent as no id.
        Return ExecuteAsync(Function() _bm3.DeleteBarItemAsync(CatchNull(Of Byte)(ItemId), CatchNull(Of Byte)(CategoryId))).Result
    End Function

    ''' <summary>
    ''' Deletes the given mode of orders. The choices are:
    ''' * All:           All Orders.
    ''' * ProcessedOnly: Orders that have been processed.
    ''' * ByOrderIdList: Needs order ids, which this method does not pass; use DeleteBarOrdersByIdList.
    ''' </summary>
    ''' <param name="mode">Mode of BarOrders to delete.</param>
    ''' <returns></returns>
    Public Function DeleteBarOrders(mode As Enums.ComDeleteBarOrdersMode) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(DeleteBarOrders)}({NameOf(mode)}:={mode})")
        ' The enum's underlying number is what gets sent, so renumbering ComDeleteBarOrdersMode
        ' changes which orders are deleted.
        Return ExecuteAsync(Function() _bm3.DeleteBarOrdersAsync(CByte(mode))).Result
    End Function

    ''' <summary>
    ''' Delete bar orders by a list of ids.
    ''' </summary>
    ''' <returns></returns>
    Public Function DeleteBarOrdersByIdList(ByRef orderIds As Integer()) As Enums.ComCommunicationResult
        DebugLogger.Debug($"{NameOf(DeleteBarOrdersByIdList)}({NameOf(orderIds)}.Count:={orderIds.Length})")

        ' The array is copied into a list. An empty array is not rejected here; the client
        ' refuses it for this mode.
        Dim orderIdList = (From id In orderIds
                 Select id).ToList
        Return ExecuteAsync(Function() _bm3.DeleteBarOrdersAsync(Enums.ComDeleteBarOrdersMode.ByOrderIdList, orderIdList)).Result
    End Function


    Private Async Function ExecuteAsync(func As Func(Of Task(Of (BM3Infrastructure.Enums.CommunicationResult, String)))) As _
        Task(Of Enums.ComCommunicationResult)

        DebugLogger.Trace($"{NameOf(ExecuteAsync)}()")
        Try
            ' Errors are cleared before each call, so LastError and LastErrorCode always describe
            ' the most recent command only.
            ClearErrors()
            Dim result = Await func()
            If result.Item1 = BM3Infrastructure.Enums.CommunicationResult.Executed Then
                Return Enums.ComCommunicationResult.Executed
            End If
            Return HandleError(result)
        Catch ex As Exception
            ErrorLogger.Error(ex)
            DebugLogger.Error(ex)
            LastError = ex.Message
            ' Exceptions from the device call, including those thrown by HandleError, are turned
            ' into Error so no exception crosses the COM boundary.
            LastErrorCode = Enums.ComCommunicationResult.Error
            Return Enums.ComCommunicationResult.Error
        End Try
    End Function

    Private Async Function GetAsync(Of T)(func As Func(Of Task(Of T))) As Task(Of T)
        DebugLogger.Trace($"{NameOf(GetAsync)}()")
        ClearErrors()
        Try
            DebugLogger.Trace($"Before execution")
            Dim result = Await func()
            DebugLogger.Trace($"Result obtained.")
            Return result
        Catch ex As Exception
            ErrorLogger.Error(ex)
            DebugLogger.Error(ex)
            LastError = ex.Message
            LastErrorCode = Enums.ComCommunicationResult.Error
            ' On failure this returns the default of T, and LastError holds the exception message.
            ' Callers test the payload for Nothing.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' 0 means "not given" and becomes Nothing; any other value is converted to T.
    ''' </summary>
    Private Shared Function CatchNull(Of T As Structure)(value As Integer) As T?
        Return If(value = 0, New T?(), CType(Convert.ChangeType(value, GetType(T)), T))
    End Function

    Private Sub ClearErrors()
        DebugLogger.Trace($"Enter {NameOf(ClearErrors)}")
        LastError = String.Empty
        LastErrorCode = Enums.ComCommunicationResult.Executed
    End Sub

    Private Function HandleError(
                      result As (BM3Infrastructure.Enums.CommunicationResult, String)
                  ) As Enums.ComCommunicationResult

        ' Failures go to both loggers so the error log is complete even when debug logging is off.
        ErrorLogger.Error($"Enter {NameOf(HandleError)}: {result.Item1}: {result.Item2}")
        DebugLogger.Error($"Enter {NameOf(HandleError)}: {result.Item1}: {result.Item2}")
        LastError = result.Item2
        ' A ServerErrorMessage reply is surfaced as NotExecuted, not Error. Callers rely on this
        ' code to tell a refused command from a failed exchange.
        If result.Item1 = BM3Infrastructure.Enums.CommunicationResult.ServerErrorMessage Then
            Me.LastErrorCode = Enums.ComCommunicationResult.NotExecuted
            Return Enums.ComCommunicationResult.NotExecuted
        ElseIf result.Item1 = BM3Infrastructure.Enums.CommunicationResult.NoConnection Then
            LastErrorCode = Enums.ComCommunicationResult.NoConnection
            Return Enums.ComCommunicationResult.NoConnection
        ElseIf result.Item1 = BM3Infrastructure.Enums.CommunicationResult.UnknownResponse Then
            Me.LastErrorCode = Enums.ComCommunicationResult.Error
            Return Enums.ComCommunicationResult.Error
        ElseIf result.Item1 = BM3Infrastructure.Enums.CommunicationResult.NotYetImplemented Then
            Me.LastErrorCode = Enums.ComCommunicationResult.NotImplemented
            Return Enums.ComCommunicationResult.NotImplemented
        ElseIf result.Item1 = BM3Infrastructure.Enums.CommunicationResult.ApiReplyValidationError Then
            Me.LastErrorCode = Enums.ComCommunicationResult.ValidationFailed
            Return Enums.ComCommunicationResult.ValidationFailed
        Else
            ' Any result not listed above throws here. Inside ExecuteAsync that exception is
            ' caught and becomes Error with LastError "Unknown error: '…'", but a direct call from
            ' GetCurrentWifiNetworkConnectionInfo lets it reach the COM caller.
            Throw New Exception($"Unknown error: '{result.Item2}'")
        End If
    End Function

End Class

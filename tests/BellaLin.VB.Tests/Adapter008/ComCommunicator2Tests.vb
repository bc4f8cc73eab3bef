Imports System.IO
Imports BCStoBM3Adapter
Imports BellaLin.Bridgemate3.Infrastructure.Models
Imports BellaLin.Framework.Net5.Logging
Imports BM3Infrastructure.Enums

Namespace Adapter008

    ' The communicator's jobs as the host calls them, through ComCommunicatorFactory2 against the device stand-in.
    ' Data goes in through the communicator's own BM3 client or the stand-in's terminal actions.
    <Collection(Bm3StandInCollection.Name)>
    Public Class ComCommunicator2Tests
        ''' <summary>
        ''' The fixture is shared by every test class of the collection and the classes run one
        ''' after another. Each test here keeps to its own section letters (T, R, E, M, P/Q) so its
        ''' assertions don't see another test's data. The reset test is the exception: it expects no
        ''' table at all afterwards.
        ''' </summary>
        Private ReadOnly _device As Bm3StandInFixture

        Public Sub New(device As Bm3StandInFixture)
            _device = device
        End Sub

        <Fact>
        Public Sub ConnectsSetsTheClockAndReadsTheServer()
            ' A first connection pushes the device clock far back. The TD call below can then only
            ' carry a recent timestamp if the Connect of the new communicator has set the clock
            ' again.
            _device.Connected().BM3.SetDateTime(#1/1/2000#).Wait() ' the device clock far off
            Dim c = New ComCommunicatorFactory2().GetTcpCommunicator()
            Assert.Equal(ComCommunicationResult.Executed, c.Connect()) ' connect, heartbeat echo, then the clock update
            _device.Terminal("tdcall C 1 N") ' stamped with the device clock
            ' The call is read back through the new communicator's own BM3 client. The lower bound
            ' of one minute before now, with no upper bound, fails if the timestamp still comes
            ' from the far-off device clock.
            Assert.InRange(c.BM3.GetTDCalls("C", Nothing).Result.Single().Timestamp, DateTimeOffset.UtcNow.AddMinutes(-1).ToUnixTimeSeconds(), Long.MaxValue)
            Dim info = c.GetServerInfo()
            Assert.Equal({1, 1}, {info.ServerVersion, info.CommandVersion})
            Assert.Equal({"standin", "BM3-STANDIN", "0.3"}, {info.Build, info.SerialNumber, info.HardwareVersion})
            Assert.Equal(ComCommunicationResult.Executed, c.Heartbeat())
            Assert.NotEmpty(c.GetVersionInfo())
        End Sub

        <Fact>
        Public Sub UsbCommunicatorReachesTheDeviceOnlyWhenItsSettingNamesIt()
            Try
                Environment.SetEnvironmentVariable(LibUsbDotNet.UsbDevice.StandInVariable, Bm3StandInFixture.Address)
                Dim usb = New ComCommunicatorFactory2().GetUsbCommunicator()
                Assert.Equal(ComCommunicationResult.Executed, usb.Connect())
                Assert.Equal("BM3-STANDIN", usb.GetServerInfo().SerialNumber)
                ' Cleared before the second factory call, so that communicator has no device to
                ' reach.
                Environment.SetEnvironmentVariable(LibUsbDotNet.UsbDevice.StandInVariable, Nothing)
                Dim none = New ComCommunicatorFactory2().GetUsbCommunicator()
                Assert.ThrowsAny(Of Exception)(Function() none.Connect()) ' no device: Connect reports to the caller
                ' A failed Connect both throws and leaves LastError and LastErrorCode set, which
                ' is what the host reads after catching the error.
                Assert.Equal("Connection failed", none.LastError)
                Assert.Equal(ComCommunicationResult.NoConnection, none.LastErrorCode)
            Finally
                ' Cleared again here even when an assertion failed, since the variable would
                ' otherwise reach later tests in the same process.
                Environment.SetEnvironmentVariable(LibUsbDotNet.UsbDevice.StandInVariable, Nothing)
            End Try
        End Sub

        <Fact>
        Public Sub TablesListThoseWithABridgemateAndLogOff()
            Dim c = _device.Connected()
            ' Three tables, but only tables 1 and 2 get a bridgemate, so table 3 is the one
            ' GetTables leaves out.
            For table = 1 To 3
                c.BM3.PutBridgeTableAsync("T", table).Wait()
                If table < 3 Then c.BM3.PutBridgemateAsync("T", table, B3I_Direction.North, BridgemateModel.ConnectionMode.Online).Wait()
            Next
            ' Both bridgemates are connected first, so logging off table 2 has a visible effect.
            ' Table 2 stays listed but reports IsConnected False.
            _device.Terminal("connect T 1 N 02:00:00:00:00:11")
            _device.Terminal("connect T 2 N 02:00:00:00:00:12")
            Assert.Equal(ComCommunicationResult.Executed, c.LogOffBridgemate("T", 2))
            Dim tables = c.GetTables("T")
            Assert.Equal({1, 2}, tables.Select(Function(t) t.TableNumber))
            Assert.Equal({True, False}, tables.Select(Function(t) t.Bridgemate.IsConnected))
            Assert.Equal("02:00:00:00:00:11", tables(0).Bridgemate.MacAddress)
            ' A table that was never created gives Error rather than an exception.
            Assert.Equal(ComCommunicationResult.Error, c.LogOffBridgemate("T", 9)) ' no such table
        End Sub

        <Fact>
        Public Sub ResetServerDropsTheTables()
            Dim c = _device.Connected()
            c.BM3.PutBridgeTableAsync("R", 1).Wait()
            c.BM3.PutBridgemateAsync("R", 1, B3I_Direction.North, BridgemateModel.ConnectionMode.Online).Wait()
            ' One table in section R before the reset. GetTables without a section afterwards
            ' covers every section, so the reset clears all tables. LastErrorCode reads Executed
            ' after the successful call.
            Assert.Single(c.GetTables("R"))
            Assert.Equal(ComCommunicationResult.Executed, c.ResetServer())
            Assert.Empty(c.GetTables())
            Assert.Equal(ComCommunicationResult.Executed, c.LastErrorCode)
        End Sub

        <Fact>
        Public Sub EventsArriveInOrderUntilAcknowledged()
            Dim c = _device.Connected()
            ' Table 1, round 1 with pair 3 North-South and pair 4 East-West. The result event
            ' below reports these pair numbers.
            c.BM3.PutMovementAsync("E", 1, 1, B3I_Moment.NotSet, 3, 4, Nothing, Nothing, Nothing, Nothing, 0, 0, "", 0, 0).Wait()
            ' Each terminal action answers with a word and an event id, and the id is the second
            ' field. Going by the assertions, the result line stands for board 5, four spades by
            ' North and ten tricks.
            Dim ids = {"result E 1 1 5 4S N 10 HK", "tdcall E 1 N 1"}.Select(Function(line) CInt(_device.Terminal(line).Split(" "c)(1))).ToArray()
            ' Filtering on the two ids keeps queued events of other tests out. The kept items come
            ' in queue order, result first.
            Dim items = c.GetNewEventQueueItems().Where(Function(i) ids.Contains(i.Id)).ToArray()
            Assert.Equal({ComEventQueueItemType.SaveBoardResult, ComEventQueueItemType.CallTD}, items.Select(Function(i) i.Type))
            Assert.Equal({"E", "E"}, items.Select(Function(i) i.SectionLetters))
            Dim result = items(0)
            Assert.Equal({5, 1, 3, 4}, {result.BoardNumber, result.RoundNumber, result.NorthSouth, result.EastWest})
            Assert.Equal({4, 10}, {result.Contract.Level, result.Contract.NumberOfTricksMade})
            Assert.Equal(ComDenomination.Spades, result.Contract.Denomination)
            Assert.Equal(ComDirection.North, result.Contract.Declarer)
            ' Acknowledging up to the first id removes that event and keeps the second, so the
            ' given id itself counts as acknowledged.
            Assert.Equal(ComCommunicationResult.Executed, c.AcknowledgeEventQueueUpTo(ids(0)))
            Assert.Equal({ids(1)}, c.GetNewEventQueueItems().Select(Function(i) i.Id).Where(Function(id) ids.Contains(id)))
        End Sub

        <Fact>
        Public Sub MovementsComeWithTheirBoards()
            Dim c = _device.Connected()
            For round = 1 To 2
                ' Round r gets pairs 1 and r+1 and boards 2r-1 and 2r. Round 1 thus has pairs 1/2
                ' with boards 1, 2, and round 2 has pairs 1/3 with boards 3, 4.
                c.BM3.PutMovementAsync("M", 1, round, B3I_Moment.NotSet, 1, round + 1, Nothing, Nothing, Nothing, Nothing, 0, 0, "", 0, 0).Wait()
                c.BM3.PutBoardAsync("M", 1, round, New List(Of Integer) From {2 * round - 1, 2 * round}).Wait()
            Next
            Dim movements = c.GetMovements("M").ToArray() ' the stand-in answers in key order
            Assert.Equal({1, 2}, movements.Select(Function(m) m.RoundNumber))
            Assert.Equal({1, 2}, movements(0).GetBoardNumbers())
            ' Without a section, GetMovements returns movements of every section, hence the filter
            ' on M and round 1.
            Assert.Equal({1, 2}, c.GetMovements().Single(Function(m) m.SectionLetters = "M" AndAlso m.RoundNumber = 1).GetBoardNumbers())
            Dim second = c.GetMovement("M", 1, 2)
            Assert.Equal({1, 3}, {second.NorthSouth, second.EastWest})
            Assert.Equal({3, 4}, second.GetBoardNumbers())
        End Sub

        <Fact>
        Public Sub ScoringGroupOfASection()
            Dim c = _device.Connected()
            ' Sections P and Q go into scoring groups 1 and 2, and GetScoringGroupIdForSection
            ' returns that group number.
            c.BM3.PutSectionAsync("g1", "P", "North room", 1, 1, Nothing, Nothing, False, False, "", Nothing).Wait()
            c.BM3.PutSectionAsync("g1", "Q", "South room", 2, 1, Nothing, Nothing, False, False, "", Nothing).Wait()
            Assert.Equal({1, 2}, {c.GetScoringGroupIdForSection("P"), c.GetScoringGroupIdForSection("Q")})
            Assert.Equal(ComScoringMethods.NotSet, c.GetScoremethodForSection("Q"))
            ' For a known section, setting the score method answers NotImplemented.
            Assert.Equal(ComCommunicationResult.NotImplemented, c.SetScoremethodForSection("Q", ComScoringMethods.NotSet))
            ' A section the server doesn't know
            Assert.Throws(Of ArgumentOutOfRangeException)(Function() c.GetScoringGroupIdForSection("Z"))
            ' For an unknown section it answers Error instead, with the section name quoted in
            ' LastError.
            Assert.Equal(ComCommunicationResult.Error, c.SetScoremethodForSection("Z", ComScoringMethods.NotSet))
            Assert.Contains("'Z'", c.LastError)
        End Sub

        <Fact>
        Public Sub ByteLoggingWritesToTheLoggingPathWhileEnabled()
            Dim c = _device.Connected()
            Dim dir = Directory.CreateTempSubdirectory().FullName
            Try
                ' The path is set before logging is enabled, so the byte log lands in the
                ' temporary folder searched below.
                c.SetLoggingPath(dir)
                c.EnableByteLogging()
                c.Heartbeat()
                c.DisableByteLogging()
                ' The line count is taken after disabling. The second heartbeat must leave it
                ' unchanged, which shows logging has stopped.
                Dim log = Directory.GetFiles(dir, "BM3ByteLogger_*.log").Single()
                Dim lines = File.ReadAllLines(log).Length
                c.Heartbeat()
                Assert.Contains("req:", File.ReadAllText(log))
                Assert.Equal(lines, File.ReadAllLines(log).Length)
            Finally
                ' Both logging configurations are cleared so the file target set up here does not
                ' carry into other tests of the process.
                LoggingProvider.LogFactory.Configuration = Nothing
                NLog.LogManager.Configuration = Nothing
                Directory.Delete(dir, True)
            End Try
        End Sub

        <Fact>
        Public Sub CardsConvertBetweenFlagsAndRanks()
            ' No Connect is made, since the card conversions need no device.
            Dim c = New ComCommunicatorFactory2().GetTcpCommunicator()
            Dim flags = ComCardFlags.Two Or ComCardFlags.Ten Or ComCardFlags.Ace
            Dim ranks = c.ConvertToCardRank(flags)
            ' The ranks are sorted before comparing because their order is not part of the check.
            ' Converting back must restore the same three flags.
            Assert.Equal({ComCardRank.Two, ComCardRank.Ten, ComCardRank.Ace}, ranks.OrderBy(Function(r) r))
            Assert.Equal(flags, c.ConvertToFlags(ranks))
        End Sub

        <Fact>
        Public Sub SettingsConvertBetweenScriptingAndNetDictionaries()
            Dim settings As New Scripting.Dictionary()
            ' A Boolean value comes back as the text "True" after the round trip. Keys keep their
            ' insertion order.
            settings("ShowResults") = True
            settings("Language") = "nl"
            Dim converted = ComCommunicator2.ConvertSettings(settings)
            Assert.Equal({"ShowResults", "Language"}, converted.Keys)
            Assert.Equal({"True", "nl"}, ComCommunicator2.ConvertSettings(converted).Items())
            ' Keys that differ only in type collide once they are text
            settings(1) = "a"
            settings("1") = "b"
            ' The integer 1 and the string "1" both become the key "1", and that duplicate raises
            ' ArgumentException.
            Assert.Throws(Of ArgumentException)(Function() ComCommunicator2.ConvertSettings(settings))
        End Sub

    End Class

End Namespace

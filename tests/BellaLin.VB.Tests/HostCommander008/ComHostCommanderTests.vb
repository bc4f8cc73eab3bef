Imports BCStoBM3Adapter
Imports BCStoBM3Adapter.Enums

Namespace HostCommander008

    ' The host commander's jobs as the host calls them (ComCommunicatorFactory2 -> ComCommunicator2.GetHostCommander)
    ' against the device stand-in. Each test puts in its own data under its own section letters (H, J, K, L, N, O).
    <Collection(Adapter008.Bm3StandInCollection.Name)>
    Public Class ComHostCommanderTests
        ''' <summary>
        ''' Short name for Executed, the answer of every successful host command in these tests.
        ''' </summary>
        Private Const Ok = ComCommunicationResult.Executed
        Private ReadOnly _device As Adapter008.Bm3StandInFixture
        Private ReadOnly _host As ComHostCommander

        Public Sub New(device As Adapter008.Bm3StandInFixture)
            _device = device
            _host = device.Connected().GetHostCommander()
        End Sub

        <Fact>
        Public Sub ConnectsReadsTheServerAndKeepsItsClock()
            ' Built from an unconnected communicator, so the commander's own Connect opens the
            ' link here.
            Dim host = New ComCommunicatorFactory2().GetTcpCommunicator().GetHostCommander()
            Assert.Equal(Ok, host.Connect())
            Dim info = host.GetServerInfoResponse()
            ' ServerVersion is compared as text alongside the strings.
            Assert.Equal({"1", "standin", "BM3-STANDIN"}, {info.ServerVersion.ToString(), info.Build, info.SerialNumber})
            ' The array runs the four commands in order (clock, heartbeat, log line, reboot), and
            ' each must answer Ok.
            Assert.Equal({Ok, Ok, Ok, Ok}, {host.SetServerTimeToUTCNow(), host.HeartBeat(Date.Now), host.DoLog("host log"), host.Reboot()})
        End Sub

        <Fact>
        Public Sub SoftResetKeepsPlayersAndTheFullWipeDropsThem()
            ' A player and a team go in before the reset to see which of them survives it.
            Assert.Equal(Ok, _host.PutPlayer({Player("H1", "Ann")}))
            Assert.Equal(Ok, _host.PutTeam({New ComTeam With {.TeamID = 81, .TeamName = "Reds"}}))
            ' SoftReset without an argument drops team 81 but keeps player H1. Only the full data
            ' wipe below also drops players.
            Assert.Equal(Ok, _host.SoftReset())
            Assert.Empty(_host.GetTeam(81))
            Assert.Single(_host.GetPlayer("H1"))
            Assert.Equal(Ok, _host.RebootServerWithFullDataWipe())
            Assert.Empty(_host.GetPlayer("H1"))
        End Sub

        <Fact>
        Public Sub RegistersVariablesUpdatesAndCertification()
            ' Registration round trip: the club id reads back. Unregistering a second time then
            ' fails with a message naming the club.
            Assert.Equal(Ok, _host.RegisterServer("4711", "secret"))
            Assert.Equal("4711", _host.GetServerRegistrationInfo().ClubId)
            Assert.Equal(Ok, _host.UnregisterServer("4711", "secret"))
            Assert.Equal(ComCommunicationResult.Error, _host.UnregisterServer("4711", "secret")) ' no longer registered
            Assert.Contains("Not registered to club '4711'", _host.LastError)
            Assert.Equal(ComCommunicationResult.Error, _host.RegisterServer("", "secret"))      ' refused by the client
            Assert.Contains("Club ID may not be empty", _host.LastError)

            ' Variables go in as a flat array of alternating key and value, so this sets HostA to
            ' 1 and HostB to 2. GetServerVariables returns the values in the order of the keys
            ' asked.
            Assert.Equal(Ok, _host.SetServerVariables({"HostA", "1", "HostB", "2"}))
            Assert.Equal({"1", "2"}, _host.GetServerVariables({"HostA", "HostB"}))
            Assert.Equal(Ok, _host.RemoveServerVariables({"HostA"}))
            ' Reading a removed variable throws nothing; the missing entry shows only in
            ' LastErrorCode.
            _host.GetServerVariables({"HostA"})
            Assert.Equal(ComCommunicationResult.EntryDoesNotExist, _host.LastErrorCode)
            Assert.Throws(Of InvalidOperationException)(Function() _host.SetServerVariables({"HostA"})) ' a key without value

            ' The array elements run in order, so each PutTeam falls inside its update. Team 82
            ' written before CancelUpdate is gone, and written before EndUpdate it is kept.
            Assert.Equal({Ok, Ok, Ok}, {_host.BeginUpdate(), _host.PutTeam({New ComTeam With {.TeamID = 82}}), _host.CancelUpdate()})
            Assert.Empty(_host.GetTeam(82))
            Assert.Equal({Ok, Ok, Ok}, {_host.BeginUpdate(), _host.PutTeam({New ComTeam With {.TeamID = 82}}), _host.EndUpdate()})
            Assert.Single(_host.GetTeam(82))
            Assert.Equal(ComCommunicationResult.NotExecuted, _host.EndUpdate()) ' no update open

            Assert.Equal(SystemUpdateResult.Executed, _host.SystemUpdate(SystemUpdateAction.Check).UpdateResult)
            Dim apply = _host.SystemUpdate(SystemUpdateAction.CheckAndApply, SystemUpdateMethod.MTP, "missing.img")
            Assert.Equal(SystemUpdateResult.Error, apply.UpdateResult)
            Assert.Contains("not found", apply.ResultDetails)
            ' On success the returned code echoes the requested TurnOn. With channel 0 below, the
            ' call returns the Error code instead of throwing, and the reason is in LastErrorCode.
            Assert.Equal(ComWifiTestCommandTestCode.TurnOn, _host.WifiCertificationTest(ComWifiTestCommandTestCode.TurnOn, 6,
                ComWifiTestBandwidth.TwentyMHz, ComWifiTestGiValue.ShortGi, 10, ComWifiTestMode.Off, 0))
            Assert.Equal(ComWifiTestCommandTestCode.Error, _host.WifiCertificationTest(ComWifiTestCommandTestCode.TurnOn, 0,
                ComWifiTestBandwidth.TwentyMHz, ComWifiTestGiValue.ShortGi, 10, ComWifiTestMode.Off, 0))
            Assert.Equal(ComCommunicationResult.ValidationFailed, _host.LastErrorCode) ' channel 0
        End Sub

        <Fact>
        Public Sub EventsSectionsAndScoringGroups()
            ' The tick count makes the event guids differ between runs against the same device, so
            ' GetEvents can be filtered to this test's events by prefix.
            Dim guid = Date.Now.Ticks.ToString()
            Assert.Equal(Ok, _host.PutEvent({New ComEventResponse With {.Guid = guid & "a", .EventName = "Monday", .EventDate = #2024-05-06#},
                                             New ComEventResponse With {.Guid = guid & "b", .EventName = "Tuesday", .EventDate = #2024-05-07#}}))
            Assert.Equal("Tuesday", _host.FindEvent(guid & "b").EventName)
            Assert.Equal(Ok, _host.DeleteEvent(guid & "b"))
            ' FindEvent for a deleted event still returns an object, but its Guid is Nothing.
            Assert.Null(_host.FindEvent(guid & "b").Guid)
            Assert.Equal({"Monday"}, _host.GetEvents().Where(Function(e) e.Guid.StartsWith(guid)).Select(Function(e) e.EventName))
            ' Deleting the same event again answers NotExecuted.
            Assert.Equal(ComCommunicationResult.NotExecuted, _host.DeleteEvent(guid & "b"))

            ' The groups are 71 and 72. The filter on IDs above 70 keeps groups put in elsewhere
            ' on the shared device out of the check.
            Assert.Equal(Ok, _host.PutScoringGoup({New ComScoringGroup With {.ID = 71, .ScoringMethod = ComScoringMethods.Pairs},
                                                   New ComScoringGroup With {.ID = 72, .ScoringMethod = ComScoringMethods.TeamsImp}}))
            Assert.Equal(Ok, _host.DeleteScoringGroup(72))
            Assert.Equal({ComScoringMethods.Pairs}, _host.GetScoringGroup().Where(Function(g) g.ID > 70).Select(Function(g) g.ScoringMethod))
            ' Sections J and K both go into group 71 of event "a". After K is deleted, only J is
            ' left for that event.
            Assert.Equal(Ok, _host.PutSection({Section(guid & "a", "J", 71), Section(guid & "a", "K", 71)}))
            Assert.Equal(Ok, _host.DeleteSection("K"))
            Assert.Equal({"J"}, _host.GetSection().Where(Function(s) s.EventGuid = guid & "a").Select(Function(s) s.SectionLetters))
            Assert.Equal(ComCommunicationResult.NotExecuted, _host.DeleteSection("")) ' an empty section letter
        End Sub

        <Fact>
        Public Sub TablesAndBridgemates()
            ' Section L tables 1 to 3. Putting table 1 again answers NotExecuted rather than
            ' overwriting it.
            Assert.Equal(Ok, _host.PutBridgeTable({Table(1), Table(2), Table(3)}))
            Assert.Equal(ComCommunicationResult.NotExecuted, _host.PutBridgeTable({Table(1)})) ' already there
            Assert.Equal(Ok, _host.DeleteBridgeTable("L", 3))
            Assert.Equal({1, 2}, _host.GetBridgeTable("L").Select(Function(t) t.TableNumberId).Order())
            Assert.Equal(ComCommunicationResult.NotExecuted, _host.DeleteBridgeTable("L", 3)) ' a table that isn't there

            Assert.Equal(Ok, _host.PutBridgemate({Bridgemate(1), Bridgemate(2)}))
            ' The terminal connects the North bridgemate of table 1, so both its connected and
            ' locked states read True after the lock.
            _device.Terminal("connect L 1 N 02:00:00:00:00:41")
            Assert.Equal(Ok, _host.LockBridgemate(True, "L", 1, ComDirection.North))
            Dim first = _host.GetBridgemate("L", 1).Single()
            Assert.Equal((True, True), (first.ConnectedState, first.LockedState))
            ' The lookup by MAC address finds the bridgemate connected above, at table 1.
            Assert.Equal(1, _host.GetBridgemateByMac("02:00:00:00:00:41").TableNumberId)
            ' An empty section letter is accepted by ForceBridgemateRefresh. After the log-off,
            ' ConnectedState reads False.
            Assert.Equal({Ok, Ok, Ok}, {_host.ForceBridgemateRefresh("L", 1), _host.ForceBridgemateRefresh("", 1), _host.LogOffBridgemate("L", 1, ComDirection.North)})
            Assert.False(_host.GetBridgemate("L", 1).Single().ConnectedState)
            Assert.Equal(ComCommunicationResult.ValidationFailed, _host.LogOffBridgemate("", 1)) ' a table without its section
            ' Deleting table 2's bridgemate leaves only table 1 in section L.
            Assert.Equal(Ok, _host.DeleteBridgemate("L", 2))
            Assert.Equal({1}, _host.GetBridgemate("L").Select(Function(b) b.TableNumberId))
        End Sub

        <Fact>
        Public Sub BridgemateSettingsAndHandRecords()
            ' Settings go in as flat key/value pairs for one section, table and direction. Table 1
            ' gets two settings and table 2 gets one.
            Assert.Equal(Ok, _host.PutBridgemateSettings({"ShowResults", "1", "Language", "nl"}, "N", 1, ComDirection.North))
            Assert.Equal(Ok, _host.PutBridgemateSettings({"ShowResults", "0"}, "N", 2, ComDirection.North))
            ' The values come back in a dictionary keyed by setting name and read as text.
            Dim settings = _host.GetBridgemateSettings("N", 1, ComDirection.North).Single().Settings
            Assert.Equal({"1", "nl"}, {CStr(settings("ShowResults")), CStr(settings("Language"))})
            Assert.Equal(Ok, _host.DeleteBridgemateSettings("N", 2, ComDirection.North))
            Assert.Equal({1}, _host.GetBridgemateSettings("N").Select(Function(s) s.TableNumber))
            ' Leaving out table and direction stores section-wide settings, and leaving out the
            ' section too stores event-wide settings.
            Assert.Equal({Ok, Ok}, {_host.PutBridgemateSettings({"Language", "en"}, "N"), _host.PutBridgemateSettings({"Language", "fr"})}) ' section- and event-wide
            ' Section N now has table 1's settings plus the section-wide entry, listed as table 0.
            ' Table 2's settings were deleted.
            Assert.Equal({0, 1}, _host.GetBridgemateSettings("N").Select(Function(s) s.TableNumber).Order())
            ' The event-wide settings are listed with empty section letters.
            Assert.Contains("", _host.GetBridgemateSettings().Select(Function(s) s.SectionLetters))
            ' A key without its value throws, like the server variables.
            Assert.Throws(Of InvalidOperationException)(Function() _host.PutBridgemateSettings({"ShowResults"}, "N", 1))

            ' Hand records are keyed by scoring group 61 and board number. Only North's spades are
            ' filled in.
            Assert.Equal(Ok, _host.PutHandRecord({Hand(61, 1), Hand(61, 2)}))
            Assert.Equal("AKQ2", _host.GetHandRecord(61, 1).Single().NorthSpades)
            Assert.Equal(Ok, _host.DeleteHandRecord(61, 2))
            Assert.Equal({1}, _host.GetHandRecord(61).Select(Function(h) h.BoardNumberId))
            Assert.Equal(ComCommunicationResult.NotExecuted, _host.DeleteHandRecord(61, 2))
        End Sub

        <Fact>
        Public Sub PlayersWithPagesAndTotalTeamsAndMembers()
            ' Dropping all players first removes those of other tests, so the total is exactly the
            ' three put in here.
            Assert.Equal(Ok, _host.SoftReset(ResetType.DropPlayers))
            Assert.Equal(Ok, _host.PutPlayer({Player("P1", "Ann"), Player("P2", "Bob"), Player("P3", "Cid")}))
            Assert.Equal(3, _host.GetTotalPlayerNumber())
            Assert.Equal("Bob", _host.GetPlayer("P2").Single().FirstName)
            ' With three players and a page size of 2, page 0 holds 2 players and page 1 the
            ' remaining 1.
            Assert.Equal({2, 1}, {_host.GetPlayerPage(2, 0).Length, _host.GetPlayerPage(2, 1).Length})
            Assert.Equal(Ok, _host.DeletePlayer("P2"))
            Assert.Equal({"P1", "P3"}, _host.GetPlayer().Select(Function(p) p.PlayersID).Order())
            Assert.Equal(ComCommunicationResult.NotExecuted, _host.DeletePlayer("P2"))

            ' Teams 91 and 92. After 92 is deleted, reading it gives an empty list and deleting it
            ' again answers NotExecuted.
            Assert.Equal(Ok, _host.PutTeam({New ComTeam With {.TeamID = 91, .TeamName = "Reds"}, New ComTeam With {.TeamID = 92, .TeamName = "Blues"}}))
            Assert.Equal(Ok, _host.DeleteTeam(92))
            Assert.Equal({"Reds"}, _host.GetTeam(91).Select(Function(t) t.TeamName))
            Assert.Empty(_host.GetTeam(92))
            Assert.Equal(ComCommunicationResult.NotExecuted, _host.DeleteTeam(92))
            ' Team 91 has P1 as captain and P3 as a plain member. Sorted by player id, the captain
            ' flags read True, False.
            Assert.Equal(Ok, _host.PutTeamMember({New ComTeamMember With {.TeamID = 91, .PlayerID = "P1", .Captain = True},
                                                  New ComTeamMember With {.TeamID = 91, .PlayerID = "P3"}}))
            Assert.Equal({True, False}, _host.GetTeamMember(91).OrderBy(Function(m) m.PlayerID).Select(Function(m) m.Captain))
            ' DeleteTeamMembers with only a team id removes every member of that team.
            Assert.Equal(Ok, _host.DeleteTeamMembers(91))
            Assert.Empty(_host.GetTeamMember(91))
        End Sub

        <Fact>
        Public Sub BoardsMovementsAndRounds()
            ' Section O, table 1, rounds 1 to 3. Round r has pair r North-South and pair 10+r
            ' East-West, giving East-West 11, 12 and 13.
            Dim rounds = Enumerable.Range(1, 3).Select(Function(r) New ComMovement2 With {.SectionLetters = "O", .TableNumber = 1, .RoundNumber = r,
                                                                                         .Moment = ComMoment.DuringPlay, .NorthSouth = r, .EastWest = 10 + r}).ToArray()
            Assert.Equal(Ok, _host.PutMovement(rounds))
            Assert.Equal({11, 12, 13}, _host.GetMovement("O", 1).Select(Function(m) m.EastWest).Order())
            ' Round 1 gets boards 1, 2, 3 and round 2 gets boards 4, 5, 6. Deleting board 2 of
            ' table 1, round 1 leaves 1 and 3.
            Assert.Equal(Ok, _host.PutBoard({Boards(1, 1, 2, 3), Boards(2, 4, 5, 6)}))
            Assert.Equal(Ok, _host.DeleteBoard("O", 1, 1, 2))
            Assert.Equal({1, 3}, _host.GetBoard("O", 1, 1).BoardIDs)
            Assert.Equal(ComCommunicationResult.NotExecuted, _host.DeleteBoard("O", 1, 1, 2)) ' that board is gone
            ' Deleting round 3 of table 1 leaves rounds 1 and 2. DeleteMovement for section O then
            ' leaves no movement at all.
            Assert.Equal(Ok, _host.DeleteRound(3, False, "O", 1))
            Assert.Equal({1, 2}, _host.GetMovement("O", 1).Select(Function(m) m.RoundNumber).Order())
            Assert.Equal(Ok, _host.DeleteMovement(1, True, "O"))
            Assert.Empty(_host.GetMovement("O"))
        End Sub

        <Fact>
        Public Sub BoardResultsScoresAndParticipations()
            ' 4 spades by North, ten tricks, on board 1 (no one vulnerable): 420 to North-South
            Assert.Equal(Ok, _host.PutBoardResult({Result(1, ComContractLevel.Four, 10), Result(2, ComContractLevel.Three, 8)}))
            ' Board 1's result is read back by section, table, round and board.
            Dim first = _host.GetBoardResult("H", 1, 1, 1).Single()
            Assert.Equal((ComDenomination.Spades, ComContractLevel.Four, CByte(10)), (first.Denomination, first.Level, first.Tricks))
            Assert.Equal(420, _host.GetBoardScore("H", 1, 1, 1).Single().ScoreValue)
            ' Board 2's result is deleted and only board 1's remains in section H. Deleting it
            ' again answers NotExecuted.
            Assert.Equal(Ok, _host.DeleteBoardResult(False, "H", 1, 1, 2))
            Assert.Equal({1}, _host.GetBoardResult("H").Select(Function(r) r.BoardID))
            Assert.Equal(ComCommunicationResult.NotExecuted, _host.DeleteBoardResult(False, "H", 1, 1, 2))

            ' North and South of H table 1, round 1 are seated before play, with player details
            ' sent.
            Assert.Equal(Ok, _host.PutParticipation({Seat(ComDirection.North, "H11", "Ann"), Seat(ComDirection.South, "H12", "Bob")}, includePlayerDetails:=True))
            Assert.Equal({"Ann", "Bob"}, _host.GetParticipation("H", 1, 1).Select(Function(p) p.FirstName).Order())
            Assert.Equal({ComMoment.BeforePlay}, _host.GetParticipation("H", 1, 1).Select(Function(p) p.Moment).Distinct())
            Assert.Equal(Ok, _host.PutParticipation({Seat(ComDirection.North, "H13", "Cid")})) ' one seat, no details: South stays
            ' North now holds H13, but with no details sent its first name is empty, while Bob
            ' stays at South. Sorted, the names read "" then "Bob".
            Assert.Equal({"", "Bob"}, _host.GetParticipation("H", 1, 1).Select(Function(p) p.FirstName).Order())
            ' One participation is removed by section, table, round and direction (North). The
            ' other is removed by player id H12, after which section H is empty.
            Assert.Equal(Ok, _host.DeleteParticipation(False, "H", 1, 1, ComDirection.North))
            Assert.Equal(Ok, _host.DeleteParticipation(False, "H12", 1))
            Assert.Empty(_host.GetParticipation("H"))
            Assert.Equal(ComCommunicationResult.NotExecuted, _host.DeleteParticipation(False, "H12", 1))
        End Sub

        <Fact>
        Public Sub EventQueueTimersAndTdCalls()
            ' Acknowledging up to the largest id clears events left by other tests, so the poll
            ' below sees only this test's two events.
            _host.AckEventData(Integer.MaxValue)
            ' A TD call from East at J table 4, round 2; the parsed id is used for acknowledging.
            Dim id = CInt(_device.Terminal("tdcall J 4 E 2").Split(" "c)(1))
            _device.Terminal("connect J 4 N 02:00:00:00:00:44")
            Dim items = _host.PollNewEventData()
            ' The TD call and the connect come in queue order. After acknowledging the TD call,
            ' only the connect event remains, with the next id.
            Assert.Equal({ComEventQueueItemType.CallTD, ComEventQueueItemType.ConnectBridgemate}, items.Select(Function(i) i.Type))
            Assert.Equal(Ok, _host.AckEventData(id))
            Assert.Equal({id + 1}, _host.PollNewEventData().Select(Function(i) i.Id))
            _device.Terminal("tdcall J 5 W 3")
            ' The stamp must read back as a date within a day of now.
            Assert.InRange(_host.GetTDCalls("J", 5).Single().TimeStamp, Date.Now.AddDays(-1), Date.Now.AddDays(1))
            ' The bridgemate connected above sits at North, while the call came from East.
            Assert.False(_host.GetTDCalls("J", 4).Single().Connected) ' no bridgemate at that seat
            Assert.Equal({(4, ComDirection.East, 2), (5, ComDirection.West, 3)}, _host.GetTDCalls("J").Select(Function(c) (c.TableNumberID, c.Direction, c.RoundID)).Order())

            For number = 4 To 5
                ' Tables 4 and 5 both run round 3 with 400 and 500 seconds left, and each table
                ' reads back its own state.
                Assert.Equal(Ok, _host.SetTimerState(New ComTimerState With {.SectionLetters = "J", .TableNumber = number, .CurrentRoundNumber = 3, .RemainingTime = 100 * number,
                                                                            .IsRunning = TriBooleanState.IsTrue, .IsInBreakTime = TriBooleanState.IsFalse}))
            Next
            Dim timer = _host.GetTimerState("J", 5).Single()
            Assert.Equal((3, 500, TriBooleanState.IsTrue), (timer.CurrentRoundNumber, timer.RemainingTime, timer.IsRunning))
            Assert.Equal(400, _host.GetTimerState("J", 4).Single().RemainingTime)
        End Sub

        <Fact>
        Public Sub WifiNetworks()
            ' Wifi is switched to client mode before networks are configured and joined.
            Assert.Equal(Ok, _host.WifiPower(ComWifiPowerMode.OnClient))
            Assert.Equal({Ok, Ok}, {_host.SetWifiNetworkConfig("Club", "pw"), _host.SetWifiNetworkConfig("Bar", "pw2")})
            Assert.Equal(Ok, _host.WifiConnect("Club"))
            Assert.Equal("Club", _host.GetCurrentWifiNetworkConnectionInfo().SSID)
            ' Once Bar is forgotten, only Club is configured. Connecting to Bar then answers
            ' NotExecuted, and an empty name fails validation.
            Assert.Equal({Ok, Ok}, {_host.WifiDisconnect(), _host.ForgetNetwork("Bar")})
            Assert.Equal({"Club"}, _host.GetConfiguredNetworks())
            Assert.Equal(ComCommunicationResult.NotExecuted, _host.WifiConnect("Bar")) ' no longer configured
            Assert.Equal(ComCommunicationResult.ValidationFailed, _host.WifiConnect(""))
            ' The terminal adds the network Hall, which the scan results must then list.
            _device.Terminal("wifi Hall -40")
            Assert.Equal({Ok, Ok}, {_host.StartWifiScanning(), _host.StopWifiScanning()})
            Assert.Contains("Hall", _host.GetWifiScanResults().Select(Function(n) n.ApName))
        End Sub

        <Fact>
        Public Sub BarMenu()
            ' Categories 1 and 2; deleting 2 leaves Drinks.
            Assert.Equal(Ok, _host.PutBarCategory({New ComBarCategory With {.CategoryId = 1, .CategoryName = "Drinks"},
                                                   New ComBarCategory With {.CategoryId = 2, .CategoryName = "Food"}}))
            Assert.Equal(Ok, _host.DeleteBarCategory(2))
            Assert.Equal({"Drinks"}, _host.GetBarCategory().Select(Function(c) c.CategoryName))
            ' Items 5 and 6 both sit in category 1. Deleting 6 leaves Tea.
            Assert.Equal(Ok, _host.PutBarItem({New ComBarItem With {.ItemId = 5, .CategoryId = 1, .Price = 250, .ItemName = "Tea"},
                                               New ComBarItem With {.ItemId = 6, .CategoryId = 1, .Price = 300, .ItemName = "Coffee"}}))
            Assert.Equal(Ok, _host.DeleteBarItem(6))
            Assert.Equal({"Tea"}, _host.GetBarItem(1).Select(Function(i) i.ItemName))
            Assert.Equal(ComCommunicationResult.ValidationFailed, _host.DeleteBarItem(5, 1)) ' item and category together
            Assert.Empty(_host.GetBarItem(1, 5)) ' item and category together
            Assert.Equal(ComCommunicationResult.ValidationFailed, _host.LastErrorCode)
            ' An unknown category gives an empty list, and the failure shows only in
            ' LastErrorCode.
            Assert.Empty(_host.GetBarCategory(9))
            Assert.Equal(ComCommunicationResult.ValidationFailed, _host.LastErrorCode)
            ' After all orders are deleted, deleting order 7 by id finds nothing.
            Assert.Equal(Ok, _host.DeleteBarOrders(ComDeleteBarOrdersMode.All))
            Assert.Equal(ComCommunicationResult.NotExecuted, _host.DeleteBarOrdersByIdList({7})) ' no such order
        End Sub

        ''' <summary>
        ''' Builds a player with a fixed last name and country code.
        ''' </summary>
        Private Shared Function Player(id As String, name As String) As ComPlayer
            Return New ComPlayer With {.PlayersID = id, .FirstName = name, .LastName = "Host", .CountryCode = "NL"}
        End Function

        ''' <summary>
        ''' The section's name is its letters, played as pairs.
        ''' </summary>
        Private Shared Function Section(guid As String, letters As String, group As Integer) As ComSection2
            Return New ComSection2 With {.EventGuid = guid, .SectionLetters = letters, .Name = letters, .ScoringGroupId = group, .GameType = ComGameTypes.Pairs}
        End Function

        ''' <summary>
        ''' Every table built here belongs to section L.
        ''' </summary>
        Private Shared Function Table(number As Integer) As ComBridgeTable
            Return New ComBridgeTable With {.SectionLetterId = "L", .TableNumberId = number}
        End Function

        ''' <summary>
        ''' A North bridgemate in section L at the given table.
        ''' </summary>
        Private Shared Function Bridgemate(table As Integer) As ComBridgemateResponse2
            Return New ComBridgemateResponse2 With {.SectionLetterID = "L", .TableNumberID = table, .Direction = ComDirection.North}
        End Function

        Private Shared Function Hand(group As Integer, board As Integer) As ComHandRecordResponse
            Return New ComHandRecordResponse With {.ScoringGroupId = group, .BoardNumberId = board, .NorthSpades = "AKQ2"}
        End Function

        ''' <summary>
        ''' The ParamArray numbers become the round's board list, at section O, table 1.
        ''' </summary>
        Private Shared Function Boards(round As Integer, ParamArray numbers As Integer()) As ComBoardResponse
            Return New ComBoardResponse With {.SectionLetterID = "O", .TableNumberID = 1, .RoundID = round, .BoardIDs = numbers.ToList()}
        End Function

        ''' <summary>
        ''' A spade contract by North, scored for North-South with the heart king led, at H table 1,
        ''' round 1. Only board, level and tricks vary.
        ''' </summary>
        Private Shared Function Result(board As Integer, level As ComContractLevel, tricks As Byte) As ComGetBoardResultResponse
            Return New ComGetBoardResultResponse With {.SectionLetterID = "H", .TableNumberID = 1, .RoundID = 1, .BoardID = board, .PairPlayer = 1,
                .ScoringSide = ComScoringSide.NorthSouth, .DeclarerDirection = ComDirection.North, .Denomination = ComDenomination.Spades,
                .Level = level, .Stake = ComStake.Normal, .Tricks = tricks, .LeadCardSuit = ComSuit.Hearts, .LeadCardRank = ComCardRank.King}
        End Function

        ''' <summary>
        ''' A seat at H table 1, round 1 before play, with fixed last name and country code.
        ''' </summary>
        Private Shared Function Seat(position As ComDirection, player As String, name As String) As ComGetParticipationResponse
            Return New ComGetParticipationResponse With {.SectionLetterID = "H", .TableNumberID = 1, .RoundID = 1, .Moment = ComMoment.BeforePlay,
                .Position = position, .PlayerNumberID = player, .FirstName = name, .LastName = "Host", .CountryCode = "NL"}
        End Function
    End Class

End Namespace

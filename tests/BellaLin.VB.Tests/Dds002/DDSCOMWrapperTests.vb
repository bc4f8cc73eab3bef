Imports BellaLin.DoubleDummySolverComWrapper

Namespace Dds002

    ' Runs against the installed libdds (see README); one class, so the solver is never called from two tests at once.
    Public Class DDSCOMWrapperTests

        Private Const Pbn As String = "N:AKQ2.KJ5.T93.A84 JT98.AQ3.K72.QJ3 765.T987.AQ5.K92 43.642.J864.T765"
        ' rows spades, hearts, diamonds, clubs, notrump; columns North, East, South, West
        Private ReadOnly _tricks As Integer(,) = {{9, 4, 9, 4}, {9, 4, 9, 4}, {8, 5, 8, 5}, {8, 5, 8, 5}, {9, 4, 9, 4}}
        Private ReadOnly _wrapper As New DDSCOMWrapper

        ' The deal as (hand, suit) rank bit masks, bit 2 for a two up to bit 14 for an ace.
        Private Shared Function Cards() As Integer(,)
            Dim result = New Integer(3, 3) {}
            Dim hands = Pbn.Substring(2).Split(" "c)
            For hand = 0 To 3
                For suit = 0 To 3
                    For Each rank In hands(hand).Split("."c)(suit)
                        result(hand, suit) = result(hand, suit) Or (1 << ("23456789TJQKA".IndexOf(rank) + 2))
                    Next
                Next
            Next
            Return result
        End Function

        <Fact>
        Public Sub CalculateDealGivesTheTricksOfEachHandInEachDenomination()
            Dim results As Integer(,) = Nothing
            Assert.Equal(DDSCOMWrapper.ReturnCode.NoFault, _wrapper.CalculateDeal(Cards(), results))
            Assert.Equal(_tricks, results)
        End Sub

        <Fact>
        Public Sub TheVisualBasic6AndInvertedFormsAgreeWithCalculateDeal()
            Assert.Equal(_tricks, _wrapper.CalculateVisualBasic6Deal(Cards().Cast(Of Integer)().ToArray()))
            Assert.Equal(DDSCOMWrapper.ReturnCode.NoFault, _wrapper.LastCalculationResult)

            Dim inverted As Integer(,) = Nothing
            Assert.Equal(DDSCOMWrapper.ReturnCode.NoFault, _wrapper.CalculateDealInverted(Cards(), inverted))
            Assert.Equal(New Integer(,) {{9, 4, 9, 4}, {9, 4, 9, 4}, {9, 4, 9, 4}, {8, 5, 8, 5}, {8, 5, 8, 5}}, inverted)
        End Sub

        <Fact>
        Public Sub CalculateContinuationsReturnsTheLeadsThatKeepTheTricks()
            ' East leads at notrump: East-West take 4 tricks, and every lead but the heart queen keeps them.
            Dim expected = {"C3", "CQ", "D2", "D7", "DK", "H3", "HA", "SJ"}
            Dim byDeal = FutureTricks.Create()
            Assert.Equal(DDSCOMWrapper.ReturnCode.NoFault, _wrapper.CalculateContinuations(Deal.Create(DDSCOMWrapper.Hand.East, DDSCOMWrapper.Suit.NoTrump, Cards(), {}), -1, 2, 1, byDeal))
            Dim byPbn = FutureTricks.Create()
            Assert.Equal(DDSCOMWrapper.ReturnCode.NoFault, _wrapper.CalculateContinuations(DealPbn.Create(DDSCOMWrapper.Hand.East, DDSCOMWrapper.Suit.NoTrump, Pbn, {}), -1, 2, 1, byPbn))
            For Each continuations In {byDeal.GetContinuations(), byPbn.GetContinuations()}
                Assert.All(continuations, Sub(card) Assert.Equal(4, card.Tricks))
                Assert.Equal(expected, continuations.Select(Function(card) card.Suit.ToString()(0) & "23456789TJQKA"(card.Rank - 2)).OrderBy(Function(name) name, StringComparer.Ordinal))
            Next
        End Sub

        <Fact>
        Public Sub AMalformedDealComesBackAsTheSolversErrorCode()
            ' East holds the spade ace that North holds too. Checked through SolveBoard: libdds 2.9.0 gives
            ' wrong tables for a while after CalcDDtable has rejected a deal (see README).
            Dim malformed = Cards()
            malformed(1, 0) = malformed(1, 0) Or (1 << 14)
            malformed(1, 3) = malformed(1, 3) And Not (1 << 3)
            Dim solutions = FutureTricks.Create()
            Assert.Equal(DDSCOMWrapper.ReturnCode.DuplicateCards, _wrapper.CalculateContinuations(Deal.Create(DDSCOMWrapper.Hand.East, DDSCOMWrapper.Suit.NoTrump, malformed, {}), -1, 2, 1, solutions))
        End Sub

    End Class

End Namespace

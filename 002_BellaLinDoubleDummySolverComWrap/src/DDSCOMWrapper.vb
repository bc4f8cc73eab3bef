Imports System.Diagnostics.Debug
Imports System.Runtime.InteropServices

''' <summary>
''' <para>A COM wrapper for the Double Dummy Solver (DDS) software.</para>
''' <para>See the home page for DDS for downloads, explanations, and examples.</para>
''' </summary>
<ComClass(DDSCOMWrapper.ClassId, DDSCOMWrapper.InterfaceId, DDSCOMWrapper.EventsId)>
Public Class DDSCOMWrapper

    ''' <summary>
    ''' COM clients bind to these GUIDs. Changing any of them breaks existing registrations and
    ''' compiled clients.
    ''' </summary>
    Public Const ClassId As String = "9a029351-b2ec-4c0a-8a8f-670d9fad9053"
    Public Const InterfaceId As String = "5fdebf63-1d07-4f03-bde3-eb093cd6a224"
    Public Const EventsId As String = "962aa4a1-46e3-46a2-ac95-ebaf65580d40"

    Private _lastCalculationResult As ReturnCode

    ''' <summary>
    ''' Calculate a deal by finding how many tricks each player takes in each denomination.
    ''' </summary>
    <DllImport("dds.dll", EntryPoint:="CalcDDtable", CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function CalcDDtable(deal As TableDeal, ByRef results As TableResults) As Integer
    End Function

    ''' <summary>
    ''' <para>Find the cards that may be played by the hand to play to the first trick, or to subsequent tricks.</para>
    ''' <para>Designed for interrogating double-dummy problems.</para>
    ''' </summary>
    ''' <param name="deal">Structure with input data.</param>
    ''' <param name="target">Find <paramref name="target"/> tricks. When set to -1, find maximum number.</param>
    ''' <param name="solutions">Number of solutions to generate. Can be between 1 and 3</param>
    ''' <param name="mode">
    ''' Can be 0, 1, and 2.
    ''' 0: Always find a score eqaling the par score, regardless of whether there are more cards.
    ''' 1: Such as in previous version (2.0.6).
    ''' 2: Also find lower score if there are more cards.
    ''' </param>
    ''' <param name="futureTricks">The results.</param>
    ''' <remarks>Results are always packed from the beginning of an array, tha is, results in ranks[0..n-1] and the rest ar eyet to be set.</remarks>
    <DllImport("dds.dll", EntryPoint:="SolveBoard", CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function SolveBoard(deal As Deal, target As Integer, solutions As Integer, mode As Integer, ByRef futureTricks As FutureTricks, threadIndex As Integer) As Integer
    End Function

    ''' <remarks>Results are always packed from the beginning of an array, tha is, results in ranks[0..n-1] and the rest ar eyet to be set.</remarks>
    <DllImport("dds.dll", EntryPoint:="SolveBoardPBN", CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function SolveBoardPBN(deal As DealPbn, target As Integer, solutions As Integer, mode As Integer, ByRef futureTricks As FutureTricks, threadIndex As Integer) As Integer
    End Function

    ''' <summary>
    ''' COM activation needs a public parameterless constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Calculate a deal by finding how many tricks each player takes in each denomination.
    ''' </summary>
    <ComVisible(True)>
    Public Function CalculateDeal(deal As Integer(,), ByRef resultsByDenomination As Integer(,)) As ReturnCode
        ' The deal must be a 4 by 4 array, indexed (hand, suit) as CalculateVisualBasic6Deal
        ' builds it, to fill the 16 marshalled slots.
        Dim dealTable As New TableDeal With {.Deal = deal}
        ' This must be a 20-element array to match SizeConst:=20 on TableResults.
        Dim resultsTable As New TableResults With {.Results = New Integer(19) {}}
        ' Casting an Integer to an enum does not validate it, so a native code missing from
        ' ReturnCode passes through unchanged. Compare against NoFault rather than listing
        ' cases.
        Dim calculationResult As ReturnCode = CType(CalcDDtable(dealTable, resultsTable), ReturnCode)
        ' The array is filled even when the native call reports a fault, so callers must check
        ' the returned code before using the values.
        resultsByDenomination = New Integer(4, 3) {}
        ' ReSharper disable once BuiltInTypeReferenceStyle
        For i As Int16 = 0 To 19
            ' The 20 native results hold 5 denominations by 4 players, with the player varying
            ' fastest. For example, i = 13 gives denomination 3 and player 1.
            Dim denomination As Integer = CInt(Math.Floor(i / 4))

            Dim player As Integer = i Mod 4
            ' Debug.WriteLine only runs in builds with DEBUG defined, so release builds skip
            ' this output.
            WriteLine(String.Format("denom: {0}, player: {1}", denomination, player))
            resultsByDenomination(denomination, player) = resultsTable.Results(i)
        Next

        Return calculationResult
    End Function

    ''' <summary>
    ''' An alternative method devised for use with VB6 clients.
    ''' </summary>
    <ComVisible(True)>
    Public Function CalculateVisualBasic6Deal(ByRef deal As Integer()) As Integer(,)
        Dim results As Integer(,) = New Integer(4, 3) {}
        Dim actualDeal As Integer(,) = New Integer(3, 3) {}

        ' for convennience for VB6 clients -- NOT multi-threaded safe!! -- we will remember the last result as a property
        Dim result As ReturnCode
        For handIndex As Integer = 0 To 3

            For suitIndex As Integer = 0 To 3
                ' The VB6 array is flat with 4 entries per hand, so hand 2, suit 1 reads
                ' element 9. It must hold at least 16 elements or this throws.
                actualDeal(handIndex, suitIndex) = deal((4 * handIndex) + suitIndex)
            Next
        Next

        result = CalculateDeal(actualDeal, results)
        ' VB6 callers get the array as the return value, so the status code is only reachable
        ' through this property. Each call on the same instance overwrites it.
        LastCalculationResult = result
        Return results
    End Function

    ''' <summary>
    ''' Use with extreme caution -- not multi-threaded safe!!
    ''' </summary>
    <ComVisible(True)>
    Public Property LastCalculationResult As ReturnCode
        Get
            Return _lastCalculationResult
        End Get
        Set(value As ReturnCode)
            _lastCalculationResult = value
        End Set
    End Property

    Public Function CalculateDealInverted(deal As Integer(,), ByRef resultsByDenomination As Integer(,)) As ReturnCode
        Dim calculationResult As ReturnCode = CalculateDeal(deal, resultsByDenomination)
        ' Rows are only rotated on NoFault; on any other code the array is returned in the
        ' CalculateDeal layout.
        If calculationResult = ReturnCode.NoFault Then
            ' Rotates the denomination rows so the last row moves to the top and the others
            ' shift down one. Starting from rows S,H,D,C,N (Suit values 0 to 4), the swaps
            ' give N,S,H,D,C, with NoTrump in row 0.
            For suitIndex As Integer = 4 To 1 Step -1
                Dim currentSuitScores As Integer() = New Integer() {resultsByDenomination(suitIndex, 0), resultsByDenomination(suitIndex, 1), resultsByDenomination(suitIndex, 2), resultsByDenomination(suitIndex, 3)}
                resultsByDenomination(suitIndex, 0) = resultsByDenomination(suitIndex - 1, 0)
                resultsByDenomination(suitIndex, 1) = resultsByDenomination(suitIndex - 1, 1)
                resultsByDenomination(suitIndex, 2) = resultsByDenomination(suitIndex - 1, 2)
                resultsByDenomination(suitIndex, 3) = resultsByDenomination(suitIndex - 1, 3)
                resultsByDenomination(suitIndex - 1, 0) = currentSuitScores(0)
                resultsByDenomination(suitIndex - 1, 1) = currentSuitScores(1)
                resultsByDenomination(suitIndex - 1, 2) = currentSuitScores(2)
                resultsByDenomination(suitIndex - 1, 3) = currentSuitScores(3)
            Next
        Else
            Return calculationResult
        End If
        Return calculationResult
    End Function

    ''' <summary>
    ''' threadIndex defaults to 0, so concurrent callers must pass distinct indexes themselves.
    ''' </summary>
    Public Function CalculateContinuations(deal As Deal, target As Integer, solutions As Integer, mode As Integer, ByRef futureTricks As FutureTricks, Optional threadIndex As Integer = 0) As ReturnCode
        Return CType(SolveBoard(deal, target, solutions, mode, futureTricks, threadIndex), ReturnCode)
    End Function

    ''' <summary>
    ''' This does the same as the Deal overload, but the cards come as the 80-character text
    ''' built by DealPbn.Create.
    ''' </summary>
    Public Function CalculateContinuations(deal As DealPbn, target As Integer, solutions As Integer, mode As Integer, ByRef futureTricks As FutureTricks, Optional threadIndex As Integer = 0) As ReturnCode
        Return CType(SolveBoardPBN(deal, target, solutions, mode, futureTricks, threadIndex), ReturnCode)
    End Function

    ''' <summary>
    ''' NotSet (-1) marks unused slots, as FutureTricks.Create does for Suit.
    ''' </summary>
    Public Enum Suit
        NotSet = -1

        Spades = 0
        Hearts = 1
        Diamonds = 2
        Clubs = 3
        NoTrump = 4
    End Enum

    ''' <summary>
    ''' The numeric values follow the North, East, South, West order used for the first index of
    ''' the deal arrays.
    ''' </summary>
    Public Enum Hand
        North = 0
        East = 1
        South = 2
        West = 3
    End Enum


    Public Enum Side
        NS = 0
        EW = 1
    End Enum


    ''' <summary>
    ''' The ReturnCode values are compared against integers returned by dds.dll, so changing
    ''' them breaks the mapping.
    ''' </summary>
    <ComVisible(True)>
    Public Enum ReturnCode
        NoFault = 1
        UnknownFault = -1
        ZeroCards = -2
        TargetToHigh = -3
        DuplicateCards = -4
        TargetWrongLo = -5
        TargetWrongHi = -7
        SolnsWrong = -8
        TooManyCards = -10
    End Enum


    Public Enum Vulnerable
        None = 0
        Both = 1
        NSOnly = 2
        EWOnly = 3
    End Enum

    ''' <summary>
    ''' There is no member for 0, so unused rank slots hold 0 rather than a real card.
    ''' </summary>
    Public Enum CardValue
        ' ReSharper disable once UnusedMember.Global
        Two = 2
        ' ReSharper disable once UnusedMember.Global
        Three = 3
        ' ReSharper disable once UnusedMember.Global
        Four = 4
        Five = 5
        Six = 6
        ' ReSharper disable once UnusedMember.Global
        Seven = 7
        Eight = 8
        ' ReSharper disable once UnusedMember.Global
        Nine = 9
        ' ReSharper disable once UnusedMember.Global
        Ten = 10
        Jack = 11
        ' ReSharper disable once UnusedMember.Global
        Queen = 12
        ' ReSharper disable once UnusedMember.Global
        King = 13
        Ace = 14
    End Enum

End Class


''' <summary>
''' Represents a card.
''' </summary>
Public Structure Card
    ' should always be non-static since a card has meaning only as an element of a deck of cards
    ' ReSharper disable NotAccessedField.Global

    Public Suit As DDSCOMWrapper.Suit
    Public Rank As DDSCOMWrapper.CardValue
    ''' <summary>
    ''' Only GetContinuations sets Tricks; Card.Create leaves it 0.
    ''' </summary>
    Public Tricks As Integer

    ' ReSharper restore NotAccessedField.Global
    Public Shared Function Create(suit As DDSCOMWrapper.Suit, rank As DDSCOMWrapper.CardValue) As Card
        Return New Card With {.Suit = suit, .Rank = rank}
    End Function

End Structure


''' <summary>
''' Calculate a deal by finding how many tricks each player takes in each denomination.
''' </summary>
Public Structure TableDeal
    ' ReSharper disable NotAccessedField.Global

    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> Public Deal As Integer(,)
    ' ReSharper restore NotAccessedField.Global
End Structure


''' <summary>
''' This holds 20 results, which is 5 denominations times 4 players.
''' </summary>
Public Structure TableResults
    ' ReSharper disable NotAccessedField.Global

    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=20)> Public Results As Integer()
    ' ReSharper restore NotAccessedField.Global
End Structure


''' <summary>
''' Find the cards that may be played by the hand to play to the first trick, or to subsequent tricks.
''' </summary>
''' <remarks>Designed for interrogating double-dummy problems.</remarks>
Public Structure Deal
    ' ReSharper disable NotAccessedField.Global

    ''' <summary>
    ''' Trump suit (return code 11  bad trump)
    ''' </summary>
    <MarshalAs(UnmanagedType.I4)> Public Trump As DDSCOMWrapper.Suit

    ''' <summary>
    ''' Starting leader (in a NS-EW fashion it might be necessary to displace for correct effect)
    ''' </summary>
    <MarshalAs(UnmanagedType.I4)> Public First As DDSCOMWrapper.Hand


    ''' <summary>
    ''' Suit for up to three cards to date in the trick.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3)> Public CurrentTrickSuit As DDSCOMWrapper.Suit()

    ''' <summary>
    ''' Rank for up to three cards to date in the trick.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3)> Public CurrentTrickRank As DDSCOMWrapper.CardValue()


    ''' <summary>
    ''' Remain cards in order North, East, South, West.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> Public RemainCards As Integer(,)

    ' ReSharper restore NotAccessedField.Global

    Public Shared Function Create(leadingHand As DDSCOMWrapper.Hand, trump As DDSCOMWrapper.Suit, cards As Integer(,), currentTrickCards As Card()) As Deal
        ' currentTrickCards must not be Nothing. An empty array means no card has been played
        ' to the trick.
        If currentTrickCards.Length > 3 Then
            Throw New ArgumentException("No more than three cards may have been played to the trick under investigation.")
        End If
        Dim result As New Deal
        result.First = leadingHand
        result.Trump = trump
        ' Both arrays always get 3 slots to match SizeConst:=3. Slots beyond the cards played
        ' stay 0.
        result.CurrentTrickRank = New DDSCOMWrapper.CardValue(2) {}
        result.CurrentTrickSuit = New DDSCOMWrapper.Suit(2) {}

        For i As Integer = 0 To currentTrickCards.Length - 1

            result.CurrentTrickSuit(i) = currentTrickCards(i).Suit
            result.CurrentTrickRank(i) = currentTrickCards(i).Rank
        Next

        result.RemainCards = cards
        Return result
    End Function

End Structure


Public Structure DealPbn
    ' ReSharper disable NotAccessedField.Global

    ''' <summary>
    ''' Trump suit (return code 11  bad trump)
    ''' </summary>

    <MarshalAs(UnmanagedType.I4)> Public Trump As DDSCOMWrapper.Suit

    ''' <summary>
    ''' Starting leader (in a NS-EW fashion it might be necessary to displace for correct effect)
    ''' </summary>
    <MarshalAs(UnmanagedType.I4)> Public First As DDSCOMWrapper.Hand


    ''' <summary>
    ''' Suit for up to three cards to date in the trick.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3)> Public CurrentTrickSuit As DDSCOMWrapper.Suit()

    ''' <summary>
    ''' Rank for up to three cards to date in the trick.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3)> Public CurrentTrickRank As DDSCOMWrapper.CardValue()


    ''' <summary>
    ''' Cards in order North, East, South, West.
    ''' </summary>
    ''' <remarks>The string must have a length of 80 characters (see the DDS documentation).</remarks>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=80)> Public RemainCards As Char()

    ' ReSharper restore NotAccessedField.Global

    Public Shared Function Create(leadingHand As DDSCOMWrapper.Hand, trump As DDSCOMWrapper.Suit, cards As String, currentTrickCards As Card()) As DealPbn
        ' Strings shorter than 80 characters are padded with Chr(0). For example, a
        ' 70-character string leaves slots 70 to 79 as Chr(0). A Nothing string throws before
        ' this check succeeds.
        If cards.Length > 80 Then
            Throw New ArgumentException("The cards parameter has more than 80 characters", "cards")
        End If

        If currentTrickCards.Length > 3 Then
            Throw New ArgumentException("No more than three cards may have been played to the trick under investigation.")
        End If
        Dim result As New DealPbn
        Dim remainCardsResult As Char() = New Char(79) {}
        For i As Integer = 0 To cards.Length - 1
            remainCardsResult(i) = cards(i)
        Next
        result.First = leadingHand
        result.Trump = trump
        result.CurrentTrickRank = CType(New Integer(2) {}, DDSCOMWrapper.CardValue())
        result.CurrentTrickSuit = CType(New Integer(2) {}, DDSCOMWrapper.Suit())

        For i As Integer = 0 To currentTrickCards.Length - 1

            result.CurrentTrickSuit(i) = currentTrickCards(i).Suit
            result.CurrentTrickRank(i) = currentTrickCards(i).Rank
        Next

        result.RemainCards = remainCardsResult
        Return result
    End Function

End Structure


''' <summary>
''' Structure to save results.
''' </summary>
Public Structure FutureTricks
    ' ReSharper disable NotAccessedField.Global

    ''' <summary>
    ''' Number of nodes searched.
    ''' </summary>
    <MarshalAs(UnmanagedType.I4)> Public Nodes As Integer

    ''' <summary>
    ''' Number of card to follow
    ''' </summary>
    <MarshalAs(UnmanagedType.I4)> Public Cards As Integer

    ''' <summary>
    ''' Up to 13 cards.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=13)> Public Suit As DDSCOMWrapper.Suit()

    ''' <summary>
    ''' Up to 13 cards.Cards
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=13)> Public Rank As DDSCOMWrapper.CardValue()


    ''' <summary>
    ''' Up to 13 cards, is 1 if following card is touching (equal-value), 0 otherwise.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=13)> Public EqualCards As Integer()

    ''' <summary>
    ''' up to 13 cards to follow, in descending score order.
    ''' </summary>
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=13)> Public Score As Integer()

    ' ReSharper restore NotAccessedField.Global

    Public Shared Function Create() As FutureTricks
        ' Every array is allocated at 13 entries to match SizeConst:=13. Suit slots start as
        ' NotSet so unfilled entries are distinguishable from Spades (0).
        Return New FutureTricks With {.Cards = 0,
            .EqualCards = New Integer(12) {},
            .Nodes = 0,
            .Rank = New DDSCOMWrapper.CardValue(12) {},
            .Score = New Integer(12) {},
            .Suit = {DDSCOMWrapper.Suit.NotSet, DDSCOMWrapper.Suit.NotSet, DDSCOMWrapper.Suit.NotSet, DDSCOMWrapper.Suit.NotSet, DDSCOMWrapper.Suit.NotSet, DDSCOMWrapper.Suit.NotSet, DDSCOMWrapper.Suit.NotSet, DDSCOMWrapper.Suit.NotSet, DDSCOMWrapper.Suit.NotSet, DDSCOMWrapper.Suit.NotSet, DDSCOMWrapper.Suit.NotSet, DDSCOMWrapper.Suit.NotSet, DDSCOMWrapper.Suit.NotSet}}
    End Function

    Public Function GetContinuations() As List(Of Card)
        Dim result = New List(Of Card)
        ' Only the first Cards entries are filled. When Cards is 0 the list is empty and the
        ' arrays are never read.
        For i = 0 To Cards - 1
            result.Add(New Card With {
                       .Suit = Suit(i),
                       .Rank = Rank(i),
                       .Tricks = Score(i)
                       })
        Next
        Return result
    End Function

End Structure

/*
 * Holds one board's deal for a scoring group as sixteen suit strings plus twenty double-dummy
 * trick counts, and converts it to and from the BridgeHandrecord domain type. The richer
 * constructor and SetOptimalTricks fill the model. Every suit setter passes its value through
 * CorrectToValidValues, so a stored string is either empty or uppercase with T spelled as 10.
 * GetHandrecord turns the strings back into card values with the same Bridgemate3Symbols set.
 * Trick counts use 255 as an absent marker, and HasHandEvaluationData reads that marker to decide
 * whether GetHandrecord copies them out. The persistence key pairs the scoring group with the
 * board number, and Clone can copy a board into another group.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Models
{
  using BM3Infrastructure.Enums;

  using BellaLin.Bridge.Net5.Domain;
  using BellaLin.Bridge.Net5.Extensions;
  using BellaLin.Bridge.Net5.Interfaces;
  using BellaLin.Framework.Net5.Extensions;

  using System.Collections.Generic;
  using System.Linq;

  public class HandRecordModel: Model
  {
    #region Constructors

    #region Public Constructors

    /// <summary>
    /// Leaves every suit string null and every trick count at NoDoubleDummyValue, so the new model
    /// reports IsEmpty true and carries no analysis.
    /// </summary>
    public HandRecordModel()
    {
    }

    #region Special Constructors

    /// <summary>
    /// Sets only the identity and source. The suits stay null, so IsEmpty reports true until each
    /// of the sixteen suits is assigned.
    /// </summary>
    public HandRecordModel(int scoringGroupId, int boardNumber, B3I_Source source) : this()
    {
      ScoringGroupId = scoringGroupId;
      BoardNumberId = boardNumber;
      Source = source;
    }

    /// <summary>
    /// Converts each of the sixteen suit collections to text. The results go through the property
    /// setters, so they are normalized exactly like any other input.
    /// </summary>
    public HandRecordModel(int scoringGroupId, int boardNumber, B3I_Source source, BridgeHandrecord handrecord) : this(scoringGroupId, boardNumber, source)
    {
      // GetHandrecord uses the same Bridgemate3Symbols set for the reverse conversion.
      var symbols = CardSymbols.Bridgemate3Symbols();

      NorthSpades = handrecord.NorthSpades.ToSuitString(symbols);
      NorthHearts = handrecord.NorthHearts.ToSuitString(symbols);
      NorthDiamonds = handrecord.NorthDiamonds.ToSuitString(symbols);
      NorthClubs = handrecord.NorthClubs.ToSuitString(symbols);
      EastSpades = handrecord.EastSpades.ToSuitString(symbols);
      EastHearts = handrecord.EastHearts.ToSuitString(symbols);
      EastDiamonds = handrecord.EastDiamonds.ToSuitString(symbols);
      EastClubs = handrecord.EastClubs.ToSuitString(symbols);
      SouthSpades = handrecord.SouthSpades.ToSuitString(symbols);
      SouthHearts = handrecord.SouthHearts.ToSuitString(symbols);
      SouthDiamonds = handrecord.SouthDiamonds.ToSuitString(symbols);
      SouthClubs = handrecord.SouthClubs.ToSuitString(symbols);
      WestSpades = handrecord.WestSpades.ToSuitString(symbols);
      WestHearts = handrecord.WestHearts.ToSuitString(symbols);
      WestDiamonds = handrecord.WestDiamonds.ToSuitString(symbols);
      WestClubs = handrecord.WestClubs.ToSuitString(symbols);

      // Only North spades is tested for null. When it is non-null, the other nineteen counts are
      // cast across with it. When it is null, every dd_ property keeps its 255 default from the
      // initializers.
      if (handrecord.OptimalTricksNorthSpades != null)
      {
        dd_NorthSpades = (byte) handrecord.OptimalTricksNorthSpades;
        dd_NorthHearts = (byte) handrecord.OptimalTricksNorthHearts;
        dd_NorthDiamonds = (byte) handrecord.OptimalTricksNorthDiamonds;
        dd_NorthClubs = (byte) handrecord.OptimalTricksNorthClubs;
        dd_NorthNoTrump = (byte) handrecord.OptimalTricksNorthNoTrump;

        dd_EastSpades = (byte) handrecord.OptimalTricksEastSpades;
        dd_EastHearts = (byte) handrecord.OptimalTricksEastHearts;
        dd_EastDiamonds = (byte) handrecord.OptimalTricksEastDiamonds;
        dd_EastClubs = (byte) handrecord.OptimalTricksEastClubs;
        dd_EastNoTrump = (byte) handrecord.OptimalTricksEastNoTrump;

        dd_SouthSpades = (byte) handrecord.OptimalTricksSouthSpades;
        dd_SouthHearts = (byte) handrecord.OptimalTricksSouthHearts;
        dd_SouthDiamonds = (byte) handrecord.OptimalTricksSouthDiamonds;
        dd_SouthClubs = (byte) handrecord.OptimalTricksSouthClubs;
        dd_SouthNoTrump = (byte) handrecord.OptimalTricksSouthNoTrump;

        dd_WestSpades = (byte) handrecord.OptimalTricksWestSpades;
        dd_WestHearts = (byte) handrecord.OptimalTricksWestHearts;
        dd_WestDiamonds = (byte) handrecord.OptimalTricksWestDiamonds;
        dd_WestClubs = (byte) handrecord.OptimalTricksWestClubs;
        dd_WestNoTrump = (byte) handrecord.OptimalTricksWestNoTrump;
      }
    }

    #endregion

    #endregion

    #endregion

    #region Constants

    /// <summary>
    /// Marks a missing double-dummy value. Every dd_ property starts at it, SetOptimalTricks
    /// substitutes it for null lookups, and HasHandEvaluationData compares against it. It lies
    /// outside any real trick count, which is at most 13.
    /// </summary>
    public const byte NoDoubleDummyValue = 255;
    /// <summary>
    /// Used as a set of allowed characters rather than as a pattern. CorrectToValidValues accepts a
    /// suit only when each of its characters occurs here, so "10" passes by way of its '1' and '0'
    /// characters.
    /// </summary>
    public const string SuitRegex = "AKQJ1098765432";

    #endregion

    #region Fields

    #region Private Fields

    private int _scoringGroupId;
    private int _boardNumberId;

    /// <summary>
    /// Backing fields for the suit strings. They start null and afterwards receive only values
    /// returned by CorrectToValidValues.
    /// </summary>
    private string _northSpades;
    private string _northHearts;
    private string _northDiamonds;
    private string _northClubs;

    private string _eastSpades;
    private string _eastHearts;
    private string _eastDiamonds;
    private string _eastClubs;

    private string _southSpades;
    private string _southHearts;
    private string _southDiamonds;
    private string _southClubs;

    private string _westSpades;
    private string _westHearts;
    private string _westDiamonds;
    private string _westClubs;

    #endregion

    #region Public Fields

    /// <summary>
    /// Trick counts per seat and denomination, each initialized to NoDoubleDummyValue so that a
    /// model never given analysis reads as having none.
    /// </summary>
    public byte dd_NorthSpades { get; set; } = NoDoubleDummyValue;
    public byte dd_NorthHearts { get; set; } = NoDoubleDummyValue;
    public byte dd_NorthDiamonds { get; set; } = NoDoubleDummyValue;
    public byte dd_NorthClubs { get; set; } = NoDoubleDummyValue;
    public byte dd_NorthNoTrump { get; set; } = NoDoubleDummyValue;

    public byte dd_EastSpades { get; set; } = NoDoubleDummyValue;
    public byte dd_EastHearts { get; set; } = NoDoubleDummyValue;
    public byte dd_EastDiamonds { get; set; } = NoDoubleDummyValue;
    public byte dd_EastClubs { get; set; } = NoDoubleDummyValue;
    public byte dd_EastNoTrump { get; set; } = NoDoubleDummyValue;

    public byte dd_SouthSpades { get; set; } = NoDoubleDummyValue;
    public byte dd_SouthHearts { get; set; } = NoDoubleDummyValue;
    public byte dd_SouthDiamonds { get; set; } = NoDoubleDummyValue;
    public byte dd_SouthClubs { get; set; } = NoDoubleDummyValue;
    public byte dd_SouthNoTrump { get; set; } = NoDoubleDummyValue;

    public byte dd_WestSpades { get; set; } = NoDoubleDummyValue;
    public byte dd_WestHearts { get; set; } = NoDoubleDummyValue;
    public byte dd_WestDiamonds { get; set; } = NoDoubleDummyValue;
    public byte dd_WestClubs { get; set; } = NoDoubleDummyValue;
    public byte dd_WestNoTrump { get; set; } = NoDoubleDummyValue;

    #endregion

    #endregion

    #region Methods

    #region Private Methods

    #region IEnumerable members

    /// <summary>
    /// Builds a fresh array of all sixteen suit strings, seat by seat, on each call. IsEmpty is the
    /// only caller of this private method.
    /// </summary>
    private IEnumerable<string> Suits()
    {
      return new []
             {
               NorthSpades,
               NorthHearts,
               NorthDiamonds,
               NorthClubs,
               EastSpades,
               EastHearts,
               EastDiamonds,
               EastClubs,
               SouthSpades,
               SouthHearts,
               SouthDiamonds,
               SouthClubs,
               WestSpades,
               WestHearts,
               WestDiamonds,
               WestClubs
             };
    }

    #endregion

    #endregion

    #endregion

    #region Properties

    #region Public Calculated Properties

    /// <summary>
    /// Setters never store null, because CorrectToValidValues maps null to an empty string. So this
    /// is true only when some suit property was never assigned, as after the parameterless or
    /// three-argument constructor. An empty string for a void suit does not count as empty.
    /// </summary>
    public bool IsEmpty => Suits().Any(suit => suit == null);

    #endregion

    #region Public Methods

    /// <summary>
    /// Builds a new BridgeHandrecord from this model. A null sectionNumber becomes section 0, and
    /// the vulnerability is derived from the board number rather than read from stored data.
    /// </summary>
    public BridgeHandrecord GetHandrecord(int? sectionNumber = null)
    {
      var handrecord = new BridgeHandrecord
                       {
                         SectionNumber = sectionNumber ?? 0,
                         BoardNumber = BoardNumberId,
                         Vulnerability = Vulnerability,
                         NorthSpades = NorthSpades.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                         NorthHearts = NorthHearts.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                         NorthDiamonds = NorthDiamonds.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                         NorthClubs = NorthClubs.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                         EastSpades = EastSpades.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                         EastHearts = EastHearts.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                         EastDiamonds = EastDiamonds.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                         EastClubs = EastClubs.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                         SouthSpades = SouthSpades.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                         SouthHearts = SouthHearts.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                         SouthDiamonds = SouthDiamonds.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                         SouthClubs = SouthClubs.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                         WestSpades = WestSpades.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                         WestHearts = WestHearts.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                         WestDiamonds = WestDiamonds.ToCardEnum(CardSymbols.Bridgemate3Symbols()),
                         WestClubs = WestClubs.ToCardEnum(CardSymbols.Bridgemate3Symbols())
                       };

      // Trick counts are copied only when HasHandEvaluationData holds. Otherwise the optimal-trick
      // properties of the new handrecord are left as the object initializer produced them.
      if (HasHandEvaluationData)
      {
        handrecord.OptimalTricksNorthClubs = dd_NorthClubs;
        handrecord.OptimalTricksNorthDiamonds = dd_NorthDiamonds;
        handrecord.OptimalTricksNorthHearts = dd_NorthHearts;
        handrecord.OptimalTricksNorthSpades = dd_NorthSpades;
        handrecord.OptimalTricksNorthNoTrump = dd_NorthNoTrump;

        handrecord.OptimalTricksEastClubs = dd_EastClubs;
        handrecord.OptimalTricksEastDiamonds = dd_EastDiamonds;
        handrecord.OptimalTricksEastHearts = dd_EastHearts;
        handrecord.OptimalTricksEastSpades = dd_EastSpades;
        handrecord.OptimalTricksEastNoTrump = dd_EastNoTrump;

        handrecord.OptimalTricksSouthClubs = dd_SouthClubs;
        handrecord.OptimalTricksSouthDiamonds = dd_SouthDiamonds;
        handrecord.OptimalTricksSouthHearts = dd_SouthHearts;
        handrecord.OptimalTricksSouthSpades = dd_SouthSpades;
        handrecord.OptimalTricksSouthNoTrump = dd_SouthNoTrump;

        handrecord.OptimalTricksWestClubs = dd_WestClubs;
        handrecord.OptimalTricksWestDiamonds = dd_WestDiamonds;
        handrecord.OptimalTricksWestHearts = dd_WestHearts;
        handrecord.OptimalTricksWestSpades = dd_WestSpades;
        handrecord.OptimalTricksWestNoTrump = dd_WestNoTrump;
      }

      return handrecord;
    }

    #endregion

    #region Primitive Properties

    public int ScoringGroupId
    {
      get { return _scoringGroupId; }
      set { _scoringGroupId = value; }
    }

    public int BoardNumberId
    {
      get { return _boardNumberId; }
      set { _boardNumberId = value; }
    }

    #endregion

    #region Calculated Properties

    public B3I_Source Source { get; set; }
    /// <summary>
    /// True when North's spade count differs from 255, or when the five North counts sum to zero.
    /// Only North's values are inspected; the East, South and West counts play no part. Example:
    /// after the parameterless constructor all five are 255, the sum is 1275, and the result is
    /// false.
    /// </summary>
    public bool      HasHandEvaluationData => dd_NorthSpades != NoDoubleDummyValue || dd_NorthClubs + dd_NorthDiamonds + dd_NorthHearts + dd_NorthSpades + dd_NorthNoTrump == 0;
    /// <summary>
    /// Recomputed on every read, so changing BoardNumberId changes the vulnerability reported here
    /// and copied by GetHandrecord.
    /// </summary>
    public VulnerabilityFlags Vulnerability => BoardNumberId.Vulnerability();

    #endregion

    #region PersistableModel members

    /// <summary>
    /// The tuple of scoring group and board number identifies the record for persistence. Two
    /// models with the same pair share a key, and Clone given a new group id yields a different
    /// one.
    /// </summary>
    public override object Key => (ScoringGroupId, BoardNumberId);

    #endregion

    #region Show-Properties

    #region North

    /// <summary>
    /// Each suit setter below normalizes its input through CorrectToValidValues before storing. A
    /// getter therefore returns null if the suit was never set, an empty string, or an uppercase
    /// string of allowed characters.
    /// </summary>
    public string NorthSpades
    {
      get { return _northSpades; }
      set { _northSpades = CorrectToValidValues(value); }
    }

    public string NorthHearts
    {
      get { return _northHearts; }
      set { _northHearts = CorrectToValidValues(value); }
    }

    public string NorthDiamonds
    {
      get { return _northDiamonds; }
      set { _northDiamonds = CorrectToValidValues(value); }
    }

    public string NorthClubs
    {
      get { return _northClubs; }
      set { _northClubs = CorrectToValidValues(value); }
    }

    #endregion North

    #region East

    public string EastSpades
    {
      get { return _eastSpades; }
      set { _eastSpades = CorrectToValidValues(value); }
    }

    public string EastHearts
    {
      get { return _eastHearts; }
      set { _eastHearts = CorrectToValidValues(value); }
    }

    public string EastDiamonds
    {
      get { return _eastDiamonds; }
      set { _eastDiamonds = CorrectToValidValues(value); }
    }

    public string EastClubs
    {
      get { return _eastClubs; }
      set { _eastClubs = CorrectToValidValues(value); }
    }

    #endregion East

    #region South

    public string SouthSpades
    {
      get { return _southSpades; }
      set { _southSpades = CorrectToValidValues(value); }
    }

    public string SouthHearts
    {
      get { return _southHearts; }
      set { _southHearts = CorrectToValidValues(value); }
    }

    public string SouthDiamonds
    {
      get { return _southDiamonds; }
      set { _southDiamonds = CorrectToValidValues(value); }
    }

    public string SouthClubs
    {
      get { return _southClubs; }
      set { _southClubs = CorrectToValidValues(value); }
    }

    #endregion South

    #region West

    public string WestSpades
    {
      get { return _westSpades; }
      set { _westSpades = CorrectToValidValues(value); }
    }

    public string WestHearts
    {
      get { return _westHearts; }
      set { _westHearts = CorrectToValidValues(value); }
    }

    public string WestDiamonds
    {
      get { return _westDiamonds; }
      set { _westDiamonds = CorrectToValidValues(value); }
    }

    public string WestClubs
    {
      get { return _westClubs; }
      set { _westClubs = CorrectToValidValues(value); }
    }

    #endregion West

    #endregion

    #endregion

    #region Methods

    #region Public Methods

    /// <summary>
    /// MemberwiseClone copies every field, sharing the suit string instances, which is harmless
    /// because strings cannot change in place. Setting ScoringGroupId after the copy alters only
    /// the clone, and with it the clone's Key.
    /// </summary>
    public HandRecordModel Clone(int? newScoringGroupId = null)
    {
      var returnValue = (HandRecordModel)MemberwiseClone();

      if (newScoringGroupId != null)
        returnValue.ScoringGroupId = (int) newScoringGroupId;

      return returnValue;
    }

    #endregion

    #region Private Methods

    /// <summary>
    /// Normalizes one suit. Null or whitespace gives an empty string. Otherwise the text is
    /// uppercased, each 'T' becomes "10", and the result is kept only if every character is in
    /// SuitRegex. Example: "akt9" becomes "AKT9", then "AK109", which passes. "AKX" fails on 'X'
    /// and becomes empty.
    /// </summary>
    private string CorrectToValidValues(string suit)
    {
      if (suit.IsNullOrWhiteSpace())
        return string.Empty;

      // Uppercasing has to come before the replacement so that a lowercase 't' is also turned into
      // "10".
      suit = suit.ToUpper();
      suit = suit.Replace("T", "10");

      // Any disallowed character, such as the spaces inside "A K", rejects the whole suit instead
      // of being stripped out.
      if (!suit.All(ch => SuitRegex.Contains(ch)))
        return string.Empty;

      return suit;
    }

    /// <summary>
    /// Overwrites all twenty trick counts from a dictionary keyed by seat and denomination. Each
    /// lookup that yields null is stored as NoDoubleDummyValue, so any earlier value for that key
    /// is replaced by the absent marker rather than kept.
    /// </summary>
    public void SetOptimalTricks(Dictionary<(PlayerDirection, Denomination), int?> optimalTricksDictionary)
    {
      // The ?? fallback is applied before the byte cast, so an absent entry stores exactly 255.
      dd_NorthClubs    = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.North, Denomination.Clubs)   ) ?? NoDoubleDummyValue);
      dd_NorthDiamonds = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.North, Denomination.Diamonds)) ?? NoDoubleDummyValue);
      dd_NorthHearts   = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.North, Denomination.Hearts)  ) ?? NoDoubleDummyValue);
      dd_NorthSpades   = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.North, Denomination.Spades)  ) ?? NoDoubleDummyValue);
      dd_NorthNoTrump  = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.North, Denomination.NoTrump) ) ?? NoDoubleDummyValue);

      dd_EastClubs     = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.East, Denomination.Clubs)     ) ?? NoDoubleDummyValue);
      dd_EastDiamonds  = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.East, Denomination.Diamonds)  ) ?? NoDoubleDummyValue);
      dd_EastHearts    = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.East, Denomination.Hearts)    ) ?? NoDoubleDummyValue);
      dd_EastSpades    = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.East, Denomination.Spades)    ) ?? NoDoubleDummyValue);
      dd_EastNoTrump   = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.East, Denomination.NoTrump)   ) ?? NoDoubleDummyValue);

      dd_SouthClubs    = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.South, Denomination.Clubs)   ) ?? NoDoubleDummyValue);
      dd_SouthDiamonds = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.South, Denomination.Diamonds)) ?? NoDoubleDummyValue);
      dd_SouthHearts   = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.South, Denomination.Hearts)  ) ?? NoDoubleDummyValue);
      dd_SouthSpades   = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.South, Denomination.Spades)  ) ?? NoDoubleDummyValue);
      dd_SouthNoTrump  = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.South, Denomination.NoTrump) ) ?? NoDoubleDummyValue);

      dd_WestClubs     = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.West, Denomination.Clubs)    ) ?? NoDoubleDummyValue);
      dd_WestDiamonds  = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.West, Denomination.Diamonds) ) ?? NoDoubleDummyValue);
      dd_WestHearts    = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.West, Denomination.Hearts)   ) ?? NoDoubleDummyValue);
      dd_WestSpades    = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.West, Denomination.Spades)   ) ?? NoDoubleDummyValue);
      dd_WestNoTrump   = (byte) (optimalTricksDictionary.SafeGet((PlayerDirection.West, Denomination.NoTrump)  ) ?? NoDoubleDummyValue);
    }

    #endregion

    #endregion
  }
}

namespace BellaLin.Bridgemate.DataConnectorClasses.SharedDTO;

/// <summary>
/// A TD call as the data connector passes it: the time is given as hour and minute only.
/// </summary>
public class TdCallDTO
{
    public string SectionLetters { get; set; }
    public int TableNumber { get; set; }
    public int RoundNumber { get; set; }
    public int Hour { get; set; }
    public int Minute { get; set; }
    public int Status { get; set; }
}

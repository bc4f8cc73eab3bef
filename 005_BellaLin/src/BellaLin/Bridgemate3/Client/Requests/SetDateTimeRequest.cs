/*
 * Sends a date, a time and a UTC offset string to the device. SetDateTime has to run before
 * GetPayLoad, because Year, Month and Day are private and only it sets them. The payload is the
 * year as 2 big-endian bytes, then one byte each for month, day, hour, minute and second, then the
 * offset string via Write8. SetDateTime does not call IsValidTimeZone.
 */
using System;
using System.IO;
using System.Text.RegularExpressions;
using BM3Infrastructure.Helpers;
using BM3Infrastructure.Services.PacketServices;

namespace BellaLin.Bridgemate3.Client.Requests;

public class SetDateTimeRequest : DataPayload
{
    /// <summary>
    /// Accepts a sign, hours 00-14 and minutes 00-59. For example, "+0530" and "-1400" match, while
    /// "+1500", "0100" and "+530" do not.
    /// </summary>
    private static readonly Regex TimeZoneFormat = new(@"^[+-](0[0-9]|1[0-4])[0-5][0-9]$", RegexOptions.Compiled);

    public SetDateTimeRequest()
	{
	}

    /// <summary>
    /// The date parts are copied exactly as given, with no Kind conversion. A null or empty
    /// timeZone falls back to the local offset at that moment, so it can differ across a
    /// daylight-saving change.
    /// </summary>
    public void SetDateTime(DateTime? date = null, string timeZone = "")
	{
		//	First of all, define the date
		var actualDate = date ?? DateTime.UtcNow;

		// The year fits in short, and every other part fits in a byte.
		this.Year = (short)actualDate.Year;
		this.Month = (byte)actualDate.Month;
		this.Day = (byte)actualDate.Day;

        this.Hour = (byte)actualDate.Hour;
        this.Minute = (byte)actualDate.Minute;
        this.Second = (byte)actualDate.Second;

		//	Next define the timezone (either Local or given via method parameter)
		this.TimeZone = string.IsNullOrEmpty(timeZone) ? DetermineLocalTimeZone(actualDate) : timeZone;
    }

	/// <summary>
	/// Formats the local UTC offset as sign plus HHMM. For example, an offset of -03:30 gives sign
	/// "-", |Hours| 3 → "03", |Minutes| 30 → "30", which is "-0330"; a zero offset gives "+0000".
	/// </summary>
	public static string DetermineLocalTimeZone(DateTime moment)
	{
        TimeSpan timeSpan = TimeZoneInfo.Local.GetUtcOffset(moment);

        var sign = timeSpan < TimeSpan.Zero ? "-" : "+";

        return $"{sign}{Math.Abs(timeSpan.Hours):D2}{Math.Abs(timeSpan.Minutes):D2}";
	}

	public static bool IsValidTimeZone(string timeZone)
	{
		return !string.IsNullOrEmpty(timeZone) && TimeZoneFormat.IsMatch(timeZone);
	}

	/// <summary>
	/// These stay 0 unless SetDateTime ran, and GetPayLoad sends whatever they hold.
	/// </summary>
	private short Year { get; set; }
	private byte Month { get; set; }
	private byte Day { get; set; }

	public byte Hour { get; set; }
    public byte Minute { get; set; }
	public byte Second { get; set; }

    public string TimeZone { get; set; }

	/// <summary>
	/// The field order and sizes here add up to 7 bytes before the offset string.
	/// </summary>
	public override byte[] GetPayLoad()
	{
		using (var payloadBuffer = new MemoryStream())
		{
			using (var outputStream = new DataOutputStream(payloadBuffer))
			{                
				//  Mandatory parameters
				outputStream.Write(BigEndian.ToBigEndian(this.Year));
				outputStream.Write(this.Month);
				outputStream.Write(this.Day);
                outputStream.Write(this.Hour);
                outputStream.Write(this.Minute);
                outputStream.Write(this.Second);
                outputStream.Write8(TimeZone);
			}

			return payloadBuffer.ToArray();
        }
	}

	public override void Read(IDataInputStream inputStream)
	{
		throw new System.NotSupportedException();
	}
}

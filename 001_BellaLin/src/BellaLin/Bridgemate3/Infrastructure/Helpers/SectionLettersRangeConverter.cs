using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using BellaLin.Bridgemate3.Infrastructure.Extensions;
using BellaLin.Bridgemate3.Infrastructure.ValueTypes;
using BM3Infrastructure.Enums;
using BellaLin.Bridgemate3.Infrastructure.Models;
using BellaLin.Framework.Net5.Extensions;

namespace BellaLin.Bridgemate3.Infrastructure.Helpers;

/// <summary>
/// Converts section letters ranges into section numbers range.
/// For example: "A-E" equals section numbers '1-5'.
/// For example: "A-H,M-P" equals section numbers '1-8, 13-16'.
/// </summary>
public static class SectionLettersRangeConverter
{
    private static readonly List<string> _allowedSectionLetters = SectionModelMapping.AllowedSectionLetters;

    // Regex to replace section letters A-Z into numbers 1-26 by using possible three letter sections A-ZZZ (supporting A-T only regular)
    private const string sectionLettersReplacePattern = @"[A-Z]{1,3}";
    // Regex to verify that only letters are being used in the input
    private const string sectionLettersOnlyPattern = @"^[A-Za-z,\-\s]+$";
    // Regex to replace section numbers into letters
    private const string sectionNumbersPattern = @"(7[0-8]|[1-6]?\d)";

    /// <summary>
    /// Input is trimmed and upper-cased first because the letter-to-number pattern only matches
    /// capitals. Numbers outside 1 to the count of allowed letters are dropped, and the result is
    /// distinct and sorted, so "c, a-b" gives A, B, C.
    /// </summary>
    public static List<string> ParseRange(this string input)
    {
        input = input.Trim().ToUpper();
        return ConvertToSectionNumberRange(input)
               .ParseToDistinctValues(1, _allowedSectionLetters.Count)
               .OrderBy(el => el)
               .Select(SectionModelMapping.ConvertToSectionLetters)
               .ToList();
    }

    /// <summary>
    /// Converts a collection of section letters into a range string, using dash (-) for consecutive letters
    /// and plus sign (+) for separating groups/ranges.
    /// 
    /// Example: ["A","E","C","B","D","F","I","K","J"]
    /// Converts to: "A-F + I-K"
    /// Explanation:
    /// - A-F: consecutive letters A,B,C,D,E,F
    /// - I-K: consecutive letters I,J,K
    /// - + separates the two distinct groups of letters
    /// </summary>
    /// <param name="sectionLetters">The collection of section letters to convert</param>
    /// <returns>A string representing the range of section letters, e.g. "A-C + E-G"</returns>
    public static string ToRangeString(this IEnumerable<string> sectionLetters)
    {
        // Blank entries are skipped, and letters are trimmed and upper-cased before mapping.
        // Duplicates collapse, so ["b","B"," a"] gives "A-B".
        var numbers = sectionLetters
                      .Where(letters => !string.IsNullOrWhiteSpace(letters))
                      .Select(letters => SectionModelMapping.ConvertToSectionNumber(letters.Trim().ToUpper()))
                      .Distinct()
                      .OrderBy(number => number)
                      .ToList();
        if (numbers.Count == 0) return string.Empty;
        var runs = new List<string>();
        var start = numbers[0];
        var end = numbers[0];
        // The loop runs one step past the end so that the final run is flushed. For 1,2,3,5 it
        // gives "A-C + E".
        for (var i = 1; i <= numbers.Count; i++)
        {
            // A run grows only while each number is exactly one above the current end. Any gap
            // closes the run.
            if (i < numbers.Count && numbers[i] == end + 1)
            {
                end = numbers[i];
            }
            else
            {
                runs.Add(FormatSectionRun(start, end));
                if (i < numbers.Count)
                {
                    // This starts a new run at the current number. It is skipped on the final
                    // pass, where i equals the count.
                    start = end = numbers[i];
                }
            }
        }
        return string.Join(" + ", runs);
    }

    private static string FormatSectionRun(int start, int end)
    {
        return start == end
            ? SectionModelMapping.ConvertToSectionLetters(start)
            : SectionModelMapping.ConvertToSectionLetters(start) + "-" + SectionModelMapping.ConvertToSectionLetters(end);
    }

    /// <summary>
    /// Retrieves all invalid section number ranges identified from the provided input string.
    /// The input is first converted to numeric section letter representation for validation.
    /// The invalid ranges found are converted back to section letters.
    /// </summary>
    /// <param name="input">The input string containing section letter sequences and ranges (e.g.,"A-C", "BB,CC-EE") to be validated.</param>
    /// <returns>A list of invalid section ranges and letters as strings, e.g. [BB,EE-FF]</returns>
    public static List<string> GetInvalidRanges(string input)
    {
        var converted = ConvertToSectionNumberRange(input);
        // When the input holds anything other than letters, commas, dashes or whitespace, the
        // whole input is returned as one invalid range. There is no upper-casing here, so
        // lower-case letters are left unconverted.
        if (converted.IsNullOrEmpty()) return ( new[] { input } ).ToList();
        return converted.ExtractInvalidRanges(1, _allowedSectionLetters.Count).ToList().Select(ConvertToSectionLettersRange).ToList();
    }

    /// <summary>
    /// Converts an input string of section letters into a dash separated range of section numbers.
    /// For example: "A-E" equals section numbers '1-5'
    /// For example: "A-H,M-P" equals section numbers '1-8, 13-16'
    /// Returns an empty string if the input doesnot match the :section' letters and range' pattern.
    /// Processes input by replacing section letters with numeric representations for easier computation.
    /// </summary>
    /// <param name="input">The input string containing section letters and ranges (e.g., "A-E", "A-H,M-P") that need to be converted to numeric representation.</param>
    /// <returns>A string representing the converted section numbers or an empty string if the input format is invalid.</returns>
    private static string ConvertToSectionNumberRange(string input)
    {
        // Validation comes before replacement, so digits typed by the user are rejected rather
        // than mixed with the numbers produced from letters.
        var isMatch = Regex.Match(input, sectionLettersOnlyPattern).Success;
        if (!isMatch) return string.Empty;
        // Each run of one to three capital letters becomes its section number, so "A-H,M-P"
        // becomes "1-8,13-16".
        return Regex.Replace(input, sectionLettersReplacePattern, match => SectionModelMapping.ConvertToSectionNumber(match.Value).ToString());
    }

    /// <summary>
    /// Converts section numbers inside the input string into section letters.
    /// Uses SectionModelMapping to map numbers to corresponding letters.
    /// Performs a regex-based transformation on the input.
    /// </summary>
    /// <param name="input">The input string containing section numbers separated by the allowed range delimiter.</param>
    /// <returns>A string where section numbers are converted into section letters.</returns>
    private static string ConvertToSectionLettersRange(string input)
    {
        // The pattern matches 0 to 78 with the longest option tried first, so "13-16" maps back as
        // whole numbers rather than digit by digit.
        return Regex.Replace(input, sectionNumbersPattern, match => SectionModelMapping.ConvertToSectionLetters(int.Parse(match.Value)));
    }
}

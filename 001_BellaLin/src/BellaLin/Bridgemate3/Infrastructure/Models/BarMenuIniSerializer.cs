/*
 * Converts a bar menu between lists of category and item models and INI-style text with a
 * [Categories] and an [Items] section. Write emits a count and numbered keys per entry in sort
 * order. Parse first gathers the whole text into a section-to-key map with ReadSections, then
 * reads keys back through GetValue and TryGetNumber, checking each field and stopping at the first
 * problem. Categories are read completely before items, so each item's category can be checked
 * against them. The outcome is a BarMenuParseResult that holds either both lists or an error
 * message.
 */
using System.Globalization;
using System.Text;

namespace BellaLin.Bridgemate3.Infrastructure.Models;

/// <summary>
/// Serializes and parses the bar menu as the INI file content. Menu file format:
/// <code>
/// [Categories]
/// Count=&lt;nr categories&gt;
/// Cat%d_ID=%d
/// Cat%d_Name=%s
/// Cat%d_SortOrder=%d
/// [Items]
/// Count=&lt;nr items&gt;
/// Item%d_ID=%d
/// Item%d_CatID=%d
/// Item%d_Name=%s
/// Item%d_Price=%d
/// Item%d_SortOrder=%d
/// </code>
/// </summary>
public static class BarMenuIniSerializer
{
    /// <summary>
    /// Section and key names match case-insensitively when parsing, because ReadSections builds its
    /// dictionaries with OrdinalIgnoreCase.
    /// </summary>
    private const string CategoriesSection = "Categories";
    private const string ItemsSection = "Items";

    /// <summary>
    /// Nothing is validated here. Count is the size of the input list, and keys are numbered from 1
    /// in sorted order, so the order of the input lists does not affect the output.
    /// </summary>
    public static string Write(IReadOnlyList<BarCategoryModel> categories, IReadOnlyList<BarItemModel> items)
    {
        ArgumentNullException.ThrowIfNull(categories);
        ArgumentNullException.ThrowIfNull(items);

        StringBuilder sb = new();

        sb.AppendLine($"[{CategoriesSection}]");
        sb.AppendLine($"Count={categories.Count}");
        // OrderBy is a stable sort, so ties keep their input order. Example: categories with
        // SortOrder 20 and 10 are written as Cat1 for the one with 10 and Cat2 for the one with
        // 20.
        List<BarCategoryModel> orderedCategories = categories.OrderBy(c => c.SortOrder).ToList();
        for (int i = 0; i < orderedCategories.Count; i++)
        {
            string prefix = $"Cat{i + 1}";
            BarCategoryModel category = orderedCategories[i];
            sb.AppendLine($"{prefix}_ID={category.CategoryId}");
            sb.AppendLine($"{prefix}_Name={category.CategoryName}");
            sb.AppendLine($"{prefix}_SortOrder={category.SortOrder}");
        }

        sb.AppendLine($"[{ItemsSection}]");
        sb.AppendLine($"Count={items.Count}");
        // Items are grouped by category ID and sorted within each category, and the ItemN
        // numbering follows that order rather than the item IDs.
        List<BarItemModel> orderedItems = items.OrderBy(i => i.CategoryId).ThenBy(i => i.SortOrder).ToList();
        for (int i = 0; i < orderedItems.Count; i++)
        {
            string prefix = $"Item{i + 1}";
            BarItemModel item = orderedItems[i];
            sb.AppendLine($"{prefix}_ID={item.ItemId}");
            sb.AppendLine($"{prefix}_CatID={item.CategoryId}");
            sb.AppendLine($"{prefix}_Name={item.ItemName}");
            sb.AppendLine($"{prefix}_Price={item.Price}");
            sb.AppendLine($"{prefix}_SortOrder={item.SortOrder}");
        }

        return sb.ToString();
    }

    /// <summary>
    /// Each failed check returns at once, so the message names the first invalid key in reading
    /// order.
    /// </summary>
    public static BarMenuParseResult Parse(string content)
    {
        // Only null is rejected here. Empty text yields no sections and then fails at the Count
        // check below.
        if (content == null)
            return BarMenuParseResult.Fail("The menu file is empty.");

        Dictionary<string, Dictionary<string, string>> sections = ReadSections(content);

        // A missing section or key gives an empty string from GetValue, which fails TryParse, so
        // "missing" and "not a number" share one message.
        if (!TryGetNumber(sections, CategoriesSection, "Count", out int categoryCount))
            return BarMenuParseResult.Fail($"Invalid menu file: [{CategoriesSection}] Count is missing or not a number.");
        if (categoryCount < 1 || categoryCount > BarConstants.MaxCategories)
            return BarMenuParseResult.Fail($"Invalid menu file: Category count must be between 1 and {BarConstants.MaxCategories} (found: {categoryCount}).");

        List<BarCategoryModel> categories = new();
        // Keys are read for indices 1 to Count only. CatN keys beyond Count are ignored, and a gap
        // inside the range fails.
        for (int i = 1;  i <= categoryCount; i++)
        {
            string prefix = $"Cat{i}";
            if (!TryGetNumber(sections, CategoriesSection, $"{prefix}_ID", out int categoryId))
                return BarMenuParseResult.Fail($"Invalid menu file: {prefix}_ID is missing or not a number.");
            if (categoryId < BarConstants.MinCategoryId || categoryId > BarConstants.MaxCategoryId)
                return BarMenuParseResult.Fail($"Invalid menu file: {prefix}_ID must be between {BarConstants.MinCategoryId} and {BarConstants.MaxCategoryId}.");
            // Only categories already accepted are compared, so the second occurrence of an ID is
            // the one reported.
            if (categories.Any(c => c.CategoryId == categoryId))
                return BarMenuParseResult.Fail($"Invalid menu file: duplicate category ID {categoryId}.");

            // The value was trimmed by ReadSections, so leading or trailing spaces in a written
            // name do not survive a round trip.
            string name = GetValue(sections, CategoriesSection, $"{prefix}_Name");
            if (string.IsNullOrEmpty(name))
                return BarMenuParseResult.Fail($"Invalid menu file: {prefix}_Name is empty.");
            if (name.Length > BarConstants.MaxCategoryNameLength)
                return BarMenuParseResult.Fail($"Invalid menu file: {prefix}_Name exceeds {BarConstants.MaxCategoryNameLength} characters.");

            if (!TryGetNumber(sections, CategoriesSection, $"{prefix}_SortOrder", out int sortOrder))
                return BarMenuParseResult.Fail($"Invalid menu file: {prefix}_SortOrder is missing or not a number.");

            categories.Add(new BarCategoryModel
            {
                CategoryId = (byte)categoryId,
                CategoryName = name,
                SortOrder = (ushort)sortOrder
            });
        }

        // Zero items is accepted, while at least one category is required.
        if (!TryGetNumber(sections, ItemsSection, "Count", out int itemCount))
            return BarMenuParseResult.Fail($"Invalid menu file: [{ItemsSection}] Count is missing or not a number.");
        if (itemCount < 0 || itemCount > 255)
            return BarMenuParseResult.Fail($"Invalid menu file: Item count must be between 0 and {255} (found: {itemCount}).");

        List<BarItemModel> items = new();
        for (int i = 1; i <= itemCount; i++)
        {
            string prefix = $"Item{i}";
            if (!TryGetNumber(sections, ItemsSection, $"{prefix}_ID", out int itemId))
                return BarMenuParseResult.Fail($"Invalid menu file: {prefix}_ID is missing or not a number.");
            if (itemId < BarConstants.MinItemId || itemId > BarConstants.MaxItemId)
                return BarMenuParseResult.Fail($"Invalid menu file: {prefix}_ID must be between {BarConstants.MinItemId} and {BarConstants.MaxItemId}.");

            if (!TryGetNumber(sections, ItemsSection, $"{prefix}_CatID", out int itemCategoryId))
                return BarMenuParseResult.Fail($"Invalid menu file: {prefix}_CatID is missing or not a number.");
            // Item IDs are numbered within a category, so only the same ID in the same category
            // is a duplicate.
            if (items.Any(it => it.ItemId == itemId && it.CategoryId == itemCategoryId))
                return BarMenuParseResult.Fail($"Invalid menu file: duplicate item ID {itemId}.");
            // All categories are parsed before this loop, and ReadSections has already read the
            // whole text, so CatID only needs to name a category listed under [Categories]. The
            // order of the sections in the file does not matter.
            if (categories.All(c => c.CategoryId != itemCategoryId))
                return BarMenuParseResult.Fail($"Invalid menu file: {prefix}_CatID refers to category {itemCategoryId}, which is not defined.");

            string name = GetValue(sections, ItemsSection, $"{prefix}_Name");
            if (string.IsNullOrEmpty(name))
                return BarMenuParseResult.Fail($"Invalid menu file: {prefix}_Name is empty.");
            if (name.Length > BarConstants.MaxItemNameLength)
                return BarMenuParseResult.Fail($"Invalid menu file: {prefix}_Name exceeds {BarConstants.MaxItemNameLength} characters.");

            if (!TryGetNumber(sections, ItemsSection, $"{prefix}_Price", out int price))
                return BarMenuParseResult.Fail($"Invalid menu file: {prefix}_Price is missing or not a number.");
            // Both bounds are strict: a price of 0 fails, and so does a price equal to
            // MaxPriceExclusive.
            if (price <= 0 || price >= BarConstants.MaxPriceExclusive)
                return BarMenuParseResult.Fail($"Invalid menu file: {prefix}_Price is out of range.");

            if (!TryGetNumber(sections, ItemsSection, $"{prefix}_SortOrder", out int sortOrder))
                return BarMenuParseResult.Fail($"Invalid menu file: {prefix}_SortOrder is missing or not a number.");

            items.Add(new BarItemModel
            {
                ItemId = (byte)itemId,
                CategoryId = (byte)itemCategoryId,
                ItemName = name,
                Price = price,
                SortOrder = (ushort)sortOrder
            });
        }

        return BarMenuParseResult.Ok(categories, items);
    }

    /// <summary>
    /// Builds a map from section name to key/value pairs, both case-insensitive, from the whole
    /// text in one pass.
    /// </summary>
    private static Dictionary<string, Dictionary<string, string>> ReadSections(string content)
    {
        Dictionary<string, Dictionary<string, string>> sections = new(StringComparer.OrdinalIgnoreCase);
        Dictionary<string, string> current = null;

        // Splitting on '\n' and then trimming also strips a trailing '\r', so both LF and CRLF
        // line endings work. Blank lines and lines starting with ';' are skipped.
        foreach (string rawLine in content.Split('\n'))
        {
            string line = rawLine.Trim();
            if (line.Length == 0 || line.StartsWith(";"))
                continue;

            if (line.StartsWith("[") && line.EndsWith("]"))
            {
                string sectionName = line.Substring(1, line.Length - 2).Trim();
                // A repeated section header reopens the existing dictionary, so its keys merge
                // with the earlier ones.
                if (!sections.TryGetValue(sectionName, out current))
                {
                    current = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                    sections[sectionName] = current;
                }
                continue;
            }

            int equals = line.IndexOf('=');
            // Lines with no '=' or with nothing before it are dropped, and so are key lines that
            // appear before any section header.
            if (equals <= 0 || current == null)
                continue;

            string key = line.Substring(0, equals).Trim();
            // The value is everything after the first '=', so a value may itself contain '='. A
            // repeated key keeps the last value.
            string value = line.Substring(equals + 1).Trim();
            current[key] = value;
        }

        return sections;
    }

    /// <summary>
    /// Returns an empty string rather than null for a missing section or key, so callers can use
    /// IsNullOrEmpty or TryParse without null checks.
    /// </summary>
    private static string GetValue(Dictionary<string, Dictionary<string, string>> sections, string section, string key)
    {
        if (!sections.TryGetValue(section, out Dictionary<string, string> entries))
            return string.Empty;
        return entries.TryGetValue(key, out string value) ? value : string.Empty;
    }

    private static bool TryGetNumber(Dictionary<string, Dictionary<string, string>> sections, string section, string key, out int number)
    {
        // NumberStyles.Integer allows surrounding whitespace and a leading sign. The invariant
        // culture keeps parsing the same on every machine locale.
        return int.TryParse(GetValue(sections, section, key), NumberStyles.Integer, CultureInfo.InvariantCulture, out number);
    }
}

/// <summary>Result of parsing a bar menu file.</summary>
public class BarMenuParseResult
{
    private BarMenuParseResult(bool success, string errorMessage, List<BarCategoryModel> categories, List<BarItemModel> items)
    {
        Success = success;
        ErrorMessage = errorMessage;
        Categories = categories;
        Items = items;
    }

    public bool Success { get; }

    public string ErrorMessage { get; }

    public List<BarCategoryModel> Categories { get; }

    public List<BarItemModel> Items { get; }

    internal static BarMenuParseResult Ok(List<BarCategoryModel> categories, List<BarItemModel> items)
        => new BarMenuParseResult(true, string.Empty, categories, items);

    /// <summary>
    /// Empty lists rather than null let callers enumerate Categories and Items whatever the
    /// outcome.
    /// </summary>
    internal static BarMenuParseResult Fail(string errorMessage)
        => new BarMenuParseResult(false, errorMessage, new List<BarCategoryModel>(), new List<BarItemModel>());
}

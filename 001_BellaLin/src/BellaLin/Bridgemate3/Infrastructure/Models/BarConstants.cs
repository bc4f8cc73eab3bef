namespace BellaLin.Bridgemate3.Infrastructure.Models
{
    /// <summary>
    /// Constants for the bar categories and items.
    /// </summary>
    public static class BarConstants
    {
        /// <summary>Minimum category ID (categories are numbered 1–4).</summary>
        public const int MinCategoryId = 1;

        /// <summary>Maximum category ID.</summary>
        public const int MaxCategoryId = 4;

        /// <summary>Maximum number of categories.</summary>
        public const int MaxCategories = 4;

        /// <summary>Minimum item ID within a category.</summary>
        public const int MinItemId = 1;

        /// <summary>Maximum item ID within a category.</summary>
        public const int MaxItemId = 255;

        /// <summary>Maximum item count per category (same as MaxItemId).</summary>
        public const int MaxItems = 255;

        /// <summary>Maximum category name length.</summary>
        public const int MaxCategoryNameLength = 20;

        /// <summary>Maximum item name length.</summary>
        public const int MaxItemNameLength = 25;

        /// <summary>
        /// Exclusive upper bound of an item price in cents (2^24).
        /// </summary>
        public const int MaxPriceExclusive = 16_777_216;
    }
}

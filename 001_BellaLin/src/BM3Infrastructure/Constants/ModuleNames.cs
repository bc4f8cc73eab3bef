/*
 * Constant name string for the navigation module.
 */
namespace BM3Infrastructure.Constants
{
    public static class ModuleNames
    {
        public const string BM3_NAVIGATION = "BM3NavigationModule";
    }
}

/*
 * Constant region name strings for the menu and for the shell's top, middle, bottom and right
 * areas.
 */
namespace BM3Infrastructure.Constants;

public static class RegionNames
{
    public const string MENU_REGION = "MenuRegion";
    public const string SHELL_BOTTOM_REGION = "ShellBottomRegion";
    public const string SHELL_RIGHT_REGION = "ShellRightRegion";
    public const string SHELL_MIDDLE_REGION = "ShellMiddleRegion";
    public const string SHELL_TOP_REGION = "ShellTopRegion";
}

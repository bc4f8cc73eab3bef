/*
 * All is zero, so default(DeleteBarOrdersMode) selects All.
 */
namespace BM3Infrastructure.Enums;

public enum DeleteBarOrdersMode
{
    All = 0,
    ProcessedOnly = 1,
    ByOrderIdList = 2
}

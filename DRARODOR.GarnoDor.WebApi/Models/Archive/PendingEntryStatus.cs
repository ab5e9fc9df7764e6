/*
 * Processing state of a pending entry; New (0) is the default value.
 */
namespace DRARODOR.GarnoDor.WebApi.Models.Archive
{
    public enum PendingEntryStatus
    {
        New = 0,
        InProgress,
        Archived,
        Failed,
    }
}

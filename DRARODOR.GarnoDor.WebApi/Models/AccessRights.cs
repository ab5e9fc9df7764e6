using System;

namespace DRARODOR.GarnoDor.WebApi.Models
{
    /// <summary>
    /// Rights asked for in CheckAccess; Any (0) asks only for the Any flag of the target.
    /// </summary>
    [Flags]
    public enum AccessRights
    {
        Any = 0,
        Read = 1,
        Write = 2,
        Search = 4,
    }
}

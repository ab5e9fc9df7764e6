namespace DRARODOR.GarnoDor.WebApi.Models.Archive
{
    /// <summary>
    /// Repository of the archive's pending entries. The add-in only holds a field of this type.
    /// </summary>
    public class PendingEntryRepository : DataRepositoryBase<PendingEntryDescription>
    {
        public PendingEntryRepository(ApiConnection conn) : base(conn)
        {
        }
    }
}

/*
 * Maps a PersonType to a path-like access target string under the "master" area.
 */
namespace DRARODOR.GarnoDor.WebApi.Models.Master
{
    public static class MasterAccessTargets
    {
        public const string AreaTarget = "master";
        public const string CustomerTarget = AreaTarget + "/customer";
        public const string SupplierTarget = AreaTarget + "/supplier";
        public const string DefinitionsTarget = AreaTarget + "/definitions";

        /// <summary>
        /// Customer gives "master/customer", Supplier gives "master/supplier", and any other value
        /// falls back to "master".
        /// </summary>
        public static string GetTarget(this PersonType pt)
        {
            return pt switch
            {
                PersonType.Customer => CustomerTarget,
                PersonType.Supplier => SupplierTarget,
                _ => AreaTarget,
            };
        }
    }
}

/*
 * Holds a result string with counts of records processed, added and updated.
 */
namespace ImportExportCloudCart.Models.CloudCartModels
{
    public class ResultObject
    {
        public string result { get; set; }
        public int recordsProcessed { get; set; }
        public int recordsAdd { get; set; }
        public int recordsUpdate { get; set; }
    }
}

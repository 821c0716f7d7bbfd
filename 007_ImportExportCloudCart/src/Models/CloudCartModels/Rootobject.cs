/*
 * Holds a result string together with goods and partner counts.
 */
namespace ImportExportCloudCart.Models.CloudCartModels
{
    public class Rootobject
    {
        public string result { get; set; }
        public int goods { get; set; }
        public int partners { get; set; }
    }
}

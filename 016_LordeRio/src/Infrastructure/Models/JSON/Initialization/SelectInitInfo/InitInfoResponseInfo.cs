/*
 * Reads the identity the controller returns for a device: the taxpayer, the branch, the device id
 * and two further ids, each kept as a string exactly as received.
 */
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Initialization.SelectInitInfo
{
    /// <summary>
    /// The controller's identity of the initialised device.
    /// </summary>
    [DataContract]
    public class InitInfoResponseInfo
    {
        [DataMember(Name = "tin")]
        public string Tin { get; set; }

        [DataMember(Name = "bhfId")]
        public string BranchId { get; set; }

        [DataMember(Name = "dvcId")]
        public string DeviceId { get; set; }

        [DataMember(Name = "sdcId")]
        public string SdcId { get; set; }

        [DataMember(Name = "mrcNo")]
        public string MrcNo { get; set; }
    }
}

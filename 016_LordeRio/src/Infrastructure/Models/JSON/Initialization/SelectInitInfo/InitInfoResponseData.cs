/*
 * Holds the initialization info under the JSON key info, inside the data member of
 * InitInfoResponse.
 */
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Initialization.SelectInitInfo
{
    [DataContract]
    public class InitInfoResponseData
    {
        /// <summary>초기화 정보</summary>
        [DataMember(Name = "info")]
        public InitInfoResponseInfo Info { get; set; }
    }
}

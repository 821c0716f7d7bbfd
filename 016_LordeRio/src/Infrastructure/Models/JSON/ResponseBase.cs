using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON
{
    /// <summary>
    /// The controller's answer to a request: resultCd "000" is success, 001 to 999 an error with
    /// its message.
    /// </summary>
    [DataContract]
    public class ResponseBase
    {
        [DataMember(Name = "resultCd")]
        public string ResultCode { get; set; }

        [DataMember(Name = "resultMsg")]
        public string ResultMessage { get; set; }

        /// <remarks>YYYYMMDDHHMMSS</remarks>
        [DataMember(Name = "resultDt")]
        public string ResultDate { get; set; }
    }
}

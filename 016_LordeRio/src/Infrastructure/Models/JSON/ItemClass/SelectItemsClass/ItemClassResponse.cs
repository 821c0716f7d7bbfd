/*
 * Envelope returned by the item classification lookup, with the classification list nested under
 * data.itemClsList.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.ItemClass.SelectItemsClass
{
    /// <summary>
    /// Length caps on ResultCode and ResultDate are checked only when validation runs. No member is
    /// Required, so Data may be null after deserializing.
    /// </summary>
    [DataContract]
    public class ItemClassResponse
    {
        /// <summary>결과코드</summary>
        /// <remarks>000:정상, 001~999:Error</remarks>
        [DataMember(Name = "resultCd")]
        [StringLength(3)]
        public string ResultCode { get; set; }

        /// <summary>결과 메시지</summary>
        [DataMember(Name = "resultMsg")]
        public String ResultMessage { get; set; }

        /// <summary>결과일시</summary>
        /// <remarks>YYYYMMDDHHMMSS</remarks>
        [DataMember(Name = "resultDt")]
        [StringLength(14)]
        public String ResultDate { get; set; }

        /// <summary>응답 데이터</summary>
        [DataMember(Name = "data")]
        public ItemClassResponseData Data { get; set; }
    }
}

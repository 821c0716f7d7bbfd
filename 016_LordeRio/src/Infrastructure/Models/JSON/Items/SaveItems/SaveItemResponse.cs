/*
 * Envelope returned after saving items: result code, message and timestamp, with a data member
 * that carries no fields.
 */
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Items.SaveItems
{
    /// <summary>
    /// Only ResultCode, ResultMessage and ResultDate carry information. Data is typed as the empty
    /// SaveItemData.
    /// </summary>
    [DataContract]
    public class SaveItemResponse
    {
        /// <summary>결과코드</summary>
        /// <remarks>000:정상, 001~999:Error</remarks>
        [StringLength(3)]
        [DataMember(Name = "resultCd")]
        public string ResultCode { get; set; }

        /// <summary>결과 메시지</summary>
        [DataMember(Name = "resultMsg")]
        public string ResultMessage { get; set; }

        /// <summary>결과일시</summary>
        /// <remarks>YYYYMMDDHHMMSS</remarks>
        [StringLength(14)]
        [DataMember(Name = "resultDt")]
        public string ResultDate { get; set; }

        /// <summary>응답 데이터</summary>
        [DataMember(Name = "data")]
        public SaveItemData Data { get; set; }
    }

    /// <summary>
    /// Has no data members, so nothing inside the reply's data object reaches this model.
    /// </summary>
    [DataContract]
    public class SaveItemData
    {
    }
}

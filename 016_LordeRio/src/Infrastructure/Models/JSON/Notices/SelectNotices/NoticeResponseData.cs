/*
 * Holds the notices under noticeList. If the key is absent, the list is null rather than empty.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Notices.SelectNotices
{
    [DataContract]
    public class NoticeResponseData
    {
        /// <summary>공지사항 목록</summary>
        [DataMember(Name = "noticeList")]
        public List<NoticeInformation> NoticeList { get; set; }
    }
}

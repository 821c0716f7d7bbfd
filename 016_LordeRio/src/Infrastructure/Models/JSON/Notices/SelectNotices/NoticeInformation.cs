/*
 * One notice in the notice lookup's list: number, title, content, detail link, registrant name and
 * registration time, each under its short JSON key.
 */
using System.ComponentModel.DataAnnotations;
using System.Runtime.Serialization;

namespace LordeRio.Infrastructure.Models.JSON.Notices.SelectNotices
{
    /// <summary>
    /// NoticeNumber is a non-nullable ulong, so a notice without noticeNo deserializes as 0. The
    /// string caps run from 14 characters for regDt up to 4000 for cont.
    /// </summary>
    [DataContract]
    public class NoticeInformation
    {
        /// <summary>공지사항 번호</summary>
        [DataMember(Name = "noticeNo")]
        public ulong NoticeNumber { get; set; }

        /// <summary>공지사항 제목</summary>
        [DataMember(Name = "title")]
        [StringLength(1000)]
        public string Title { get; set; }

        /// <summary>공지사항 내용</summary>
        [DataMember(Name = "cont")]
        [StringLength(4000)]
        public string Content { get; set; }

        /// <summary>공지사항 상세 URL</summary>
        [DataMember(Name = "dtlUrl")]
        [StringLength(200)]
        public string DetailURL { get; set; }

        /// <summary>공지사항 등록자명</summary>
        [DataMember(Name = "regrNm")]
        [StringLength(60)]
        public string RegistrationName { get; set; }

        /// <summary>공지사항 등록 일시</summary>
        [DataMember(Name = "regDt")]
        [StringLength(14)]
        public string RegistrationDateTime { get; set; }
    }
}

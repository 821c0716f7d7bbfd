using System;

namespace LordeRio.Models.Dto
{
    // (41)(VSCU-10-1-01) - Database table mapping -> T_NOTICES
    public class SelectNoticesDto
    {                                                                                   // For this model
        /// <summary>
        /// The notice number is unsigned, so a negative source value cannot be held in it.
        /// </summary>
        public ulong NoticeNumber { get; set; }                                         // 1. noticeNumber    - PRIMARY

        public string Title { get; set; }                                               // 2. title           - NOT NULL

        public string Content { get; set; }                                             // 3. content         - NOT NULL

        public string DetailURL { get; set; }                                           // 4. detailUrl       - NOT NULL

        // Char(30)
        public string RegistrationName { get; set; }                                     // 5. regName          - NOT NULL

        /// <summary>
        /// The registration time is kept as text, so no date format is parsed or checked.
        /// </summary>
        public string RegistrationDateTime { get; set; }                                 // 6. regDt            - NOT NULL
    }
}

/*
 * Holds a new branch user's fields, password included, as settable text with no checks of its own.
 * The main window starts it with Tin, BranchId, registrant and modifier from SD and UsedYesNo "Y",
 * leaving the rest null.
 */
namespace LordeRio.Models.Dto.SaveBranchUser
{
    /// <summary>A branch user as a new form starts it; UsedYesNo is "Y" or "N".</summary>
    public class SaveBranchUserDto
    {
        public string Tin { get; set; }
        public string BranchId { get; set; }
        public string UserID { get; set; }
        public string UserName { get; set; }
        public string Address { get; set; }
        public string Contact { get; set; }
        public string Password { get; set; }
        public string AuthorityCode { get; set; }
        public string UsedYesNo { get; set; }
        public string Remark { get; set; }
        public string RegistrantName { get; set; }
        public string RegistrantID { get; set; }
        public string ModifierName { get; set; }
        public string ModifierID { get; set; }
    }
}

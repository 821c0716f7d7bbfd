/*
 * Maps a branch-user save DTO onto a model field by field, turning the text used-flag into a
 * boolean. The DTO's ID-suffixed names (UserID, RegistrantID, ModifierID) land in Id-suffixed
 * properties.
 */
using LordeRio.Models.Dto.SaveBranchUser;

namespace LordeRio.Models.WrapModel.SaveBranchUser
{
    public class SaveBranchUserWrapModel
    {
        public SaveBranchUserWrapModel(SaveBranchUserDto dto)
        {
            Tin = dto.Tin;
            BranchId = dto.BranchId;
            UserId = dto.UserID;
            UserName = dto.UserName;
            Address = dto.Address;
            Contact = dto.Contact;
            Password = dto.Password;
            AuthorityCode = dto.AuthorityCode;
            // Evaluates to true only for "y" or "Y". A null or empty value short-circuits to false
            // before ToUpper runs, and values such as "Yes" or "1" also give false.
            UsedYesNo = !string.IsNullOrEmpty(dto.UsedYesNo) && dto.UsedYesNo.ToUpper() == "Y";
            Remark = dto.Remark;
            RegistrantName = dto.RegistrantName;
            RegistrantId = dto.RegistrantID;
            ModifierName = dto.ModifierName;
            ModifierId = dto.ModifierID;
        }

        public string Tin { get; set; }

        public string BranchId { get; set; }

        public string UserId { get; set; }

        public string UserName { get; set; }

        public string Address { get; set; }

        public string Contact { get; set; }

        public string Password { get; set; }

        public string AuthorityCode { get; set; }

        public bool UsedYesNo { get; set; }

        public string Remark { get; set; }

        public string RegistrantName { get; set; }
        public string RegistrantId { get; set; }

        public string ModifierName { get; set; }
        public string ModifierId { get; set; }
    }
}

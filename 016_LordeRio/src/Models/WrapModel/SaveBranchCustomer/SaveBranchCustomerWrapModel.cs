/*
 * Converts a branch-customer save request DTO into a model with the same fields. It copies each
 * value across and turns the text used-flag into a boolean, and the constructor is the only code
 * that reads from the DTO.
 */
using LordeRio.Models.Dto.SaveBranchCustomer;

namespace LordeRio.Models.WrapModel.SaveBranchCustomer
{
    public class SaveBranchCustomerWrapModel
    {
        public SaveBranchCustomerWrapModel(SaveBranchCustomerDto dto)
        {
            Tin = dto.Tin;
            BranchId = dto.BranchId;
            CustomerNumber = dto.CustomerNumber;
            CustomerTin = dto.CustomerTIN;
            CustomerName = dto.CustomerName;
            Address = dto.Address;
            Contact = dto.Contact;
            Email = dto.Email;
            FaxNumber = dto.FaxNumber;
            // Only a non-empty value that upper-cases to exactly "Y" gives true, so "y" and "Y"
            // become true, while null, empty, "N" or "Yes" (which becomes "YES") all become false.
            // The null check has to run first, because calling ToUpper on null would throw.
            UsedYesNo = !string.IsNullOrEmpty(dto.UsedYesNo) && dto.UsedYesNo.ToUpper() == "Y";
            Remark = dto.Remark;
            RegistrantName = dto.RegistrantName;
            RegistrantId = dto.RegistrantID;
            ModifierName = dto.ModifierName;
            ModifierId = dto.ModifierID;
        }

        public string Tin { get; set; }

        public string BranchId { get; set; }

        public string CustomerNumber { get; set; }

        public string CustomerTin { get; set; }

        public string CustomerName { get; set; }

        public string Address { get; set; }

        public string Contact { get; set; }

        public string Email { get; set; }

        public string FaxNumber { get; set; }

        public bool UsedYesNo { get; set; }

        public string Remark { get; set; }

        public string RegistrantName { get; set; }

        public string RegistrantId { get; set; }

        public string ModifierName { get; set; }

        public string ModifierId { get; set; }
    }
}

/*
 * Builds a branch-insurance save model from its DTO by copying the codes, the name, the nullable
 * premium rate and the audit names and IDs, and by mapping the text used-flag to a boolean.
 */
using LordeRio.Models.Dto.SaveBranchInsurance;

namespace LordeRio.Models.WrapModel.SaveBranchInsurance
{
    public class SaveBranchInsuranceWrapModel
    {
        public SaveBranchInsuranceWrapModel(SaveBranchInsuranceDto dto)
        {
            Tin = dto.Tin;
            BranchId = dto.BranchId;
            InsuranceCode = dto.InsuranceCode;
            InsuranceName = dto.InsuranceName;
            PremiumRate = dto.PremiumRate;
            // True only for a non-empty flag that equals "Y" after upper-casing, so null, empty or
            // any longer word maps to false; the short-circuit keeps ToUpper from running on null.
            UsedYesNo = !string.IsNullOrEmpty(dto.UsedYesNo) && dto.UsedYesNo.ToUpper() == "Y";
            RegistrantName = dto.RegistrantName;
            RegistrantId = dto.RegistrantID;
            ModifierName = dto.ModifierName;
            ModifierId = dto.ModifierID;
        }

        public string Tin { get; set; }

        public string BranchId { get; set; }

        public string InsuranceCode { get; set; }

        public string InsuranceName { get; set; }

        public uint? PremiumRate { get; set; }

        public bool UsedYesNo { get; set; }

        public string RegistrantName { get; set; }

        public string RegistrantId { get; set; }

        public string ModifierName { get; set; }

        public string ModifierId { get; set; }
    }
}

namespace LordeRio.Models.Dto.SaveBranchInsurance
{
    /// <summary>A branch insurance as a new form starts it; UsedYesNo is "Y" or "N".</summary>
    public class SaveBranchInsuranceDto
    {
        public string Tin { get; set; }
        public string BranchId { get; set; }
        public string InsuranceCode { get; set; }
        public string InsuranceName { get; set; }
        public uint? PremiumRate { get; set; }
        public string UsedYesNo { get; set; }
        public string RegistrantName { get; set; }
        public string RegistrantID { get; set; }
        public string ModifierName { get; set; }
        public string ModifierID { get; set; }
    }
}

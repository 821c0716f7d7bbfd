/*
 * Holds a new branch customer's fields as settable text with no checks of its own. The main window
 * starts it with Tin, BranchId, registrant and modifier from SD and UsedYesNo "Y", then wraps it
 * for the form.
 */
namespace LordeRio.Models.Dto.SaveBranchCustomer
{
    /// <summary>A branch customer as a new form starts it; UsedYesNo is "Y" or "N".</summary>
    public class SaveBranchCustomerDto
    {
        public string Tin { get; set; }
        public string BranchId { get; set; }
        public string CustomerNumber { get; set; }
        public string CustomerTIN { get; set; }
        public string CustomerName { get; set; }
        public string Address { get; set; }
        public string Contact { get; set; }
        public string Email { get; set; }
        public string FaxNumber { get; set; }
        public string UsedYesNo { get; set; }
        public string Remark { get; set; }
        public string RegistrantName { get; set; }
        public string RegistrantID { get; set; }
        public string ModifierName { get; set; }
        public string ModifierID { get; set; }
    }
}

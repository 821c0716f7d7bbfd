namespace LordeRio.Models.Dto.UpdateImportItem
{
    /// <summary>An imported item's update as its form starts it; codes and dates are text.</summary>
    public class UpdateImportItemDto
    {
        public string Tin { get; set; }
        public string BranchId { get; set; }
        public string TaskCode { get; set; }
        public string DeclarationDate { get; set; }
        public uint? ItemSequence { get; set; }
        public string HSCode { get; set; }
        public string ItemClassificationCode { get; set; }
        public string ItemCode { get; set; }
        public string ImportItemStatusCode { get; set; }
        public string Remark { get; set; }
        public string ModifierName { get; set; }
        public string ModifierId { get; set; }
    }
}

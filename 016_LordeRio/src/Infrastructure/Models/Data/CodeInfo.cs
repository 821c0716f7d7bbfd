namespace LordeRio.Infrastructure.Models.Data
{
    /// <summary>One entry of a code table: the code the controller takes and its name.</summary>
    public class CodeInfo
    {
        public string Code { get; set; }
        public string Name { get; set; }

        public override string ToString()
        {
            return Code + " - " + Name;
        }
    }
}

namespace LordeRio.Models.Entities
{
    /// <summary>A company registration of the warehouse (table registration).</summary>
    public class RegistrationObject
    {
        public int Id { get; set; }
        public string Name { get; set; }
    }

    /// <summary>A user of the warehouse who operates the documents.</summary>
    public class Operator
    {
        public int Id { get; set; }
        public string Name { get; set; }
    }
}

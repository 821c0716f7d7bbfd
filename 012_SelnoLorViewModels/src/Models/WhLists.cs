namespace SelnoLor.Models
{
    /// <summary>A row of a warehouse list that the manager chooses from: its ID and the name it shows.</summary>
    public abstract class WhListItem
    {
        public int Id { get; set; }
        public string Name { get; set; }

        public override string ToString() => Name;
    }

    /// <summary>A company of the warehouse's registration.</summary>
    public class RegistrationObject : WhListItem { }

    /// <summary>A user of the warehouse, who the sales are written by.</summary>
    public class Operator : WhListItem { }

    /// <summary>A location of the warehouse, whose stock the sales take.</summary>
    public class WhObject : WhListItem { }

    /// <summary>A payment type (paymenttypes), the sales' payments are of.</summary>
    public class PaymentType : WhListItem { }
}

/*
 * Marks a registration as automatic (1) or manual (2).
 */
using System.ComponentModel;

namespace LordeRio.Infrastructure.Models.Enums
{
    public enum RegistrationType
    {
        [Description("Automatic")]
        Automatic = 1,

        [Description("Manual")]
        Manual = 2
    }
}

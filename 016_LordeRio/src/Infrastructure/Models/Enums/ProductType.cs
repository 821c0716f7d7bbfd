/*
 * Three product categories numbered from 1, with display text held in Description attributes.
 */
using System.ComponentModel;

namespace LordeRio.Infrastructure.Models.Enums
{
    public enum ProductType
    {
        [Description("Raw material")]
        RawMaterial = 1,

        [Description("Finished product")]
        FinishedProduct = 2,

        [Description("Service, other product type")]
        Service = 3
    }
}

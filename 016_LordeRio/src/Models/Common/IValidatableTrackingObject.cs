/*
 * Adds an IsValid flag to objects that track, accept or reject changes and raise PropertyChanged.
 */
using System.ComponentModel;

namespace LordeRio.Models.Common
{
    public interface IValidatableTrackingObject : IRevertibleChangeTracking, INotifyPropertyChanged
    {
        bool IsValid { get; }
    }
}

/*
 * Loading states. None is 0, so it is the default of an unset field.
 */
namespace LordeRio.ViewModels
{
    public enum LoadDataStatus
    {
        None,
        Loading,
        Error,
        Success
    }
}

// Stand-in for System.Windows.Interactivity (the Blend SDK's WPF behaviours), which is not on the
// package feed. It holds only the typed trigger action that 011's SystemSoundPlayerAction derives
// from: an action attached to one element of type T and run with a parameter.
namespace System.Windows.Interactivity
{
    public abstract class TriggerAction<T> : DependencyObject where T : DependencyObject
    {
        /// <summary>The element the action is attached to.</summary>
        public T AssociatedObject { get; private set; }

        public void Attach(DependencyObject dependencyObject)
        {
            AssociatedObject = (T)dependencyObject;
        }

        public void Detach()
        {
            AssociatedObject = null;
        }

        /// <summary>Runs the action, as a trigger does when it fires.</summary>
        public void CallInvoke(object parameter)
        {
            Invoke(parameter);
        }

        protected abstract void Invoke(object parameter);
    }
}

/*
 * Adapts delegates to WPF's ICommand: Execute runs the action and CanExecute asks the optional
 * predicate. CanExecuteChanged hands its subscribers to CommandManager.RequerySuggested, so WPF
 * re-queries enablement by itself.
 */
using System;
using System.Windows.Input;

namespace SelnoLor.Helper
{
    /// <summary>A command that runs an action, enabled while canExecute (when given) allows it.</summary>
    public class RelayCommand : ICommand
    {
        private readonly Action<object> execute;
        private readonly Func<object, bool> canExecute;

        public RelayCommand(Action<object> execute, Func<object, bool> canExecute = null)
        {
            this.execute = execute;
            this.canExecute = canExecute;
        }

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        /// <summary>
        /// With no predicate, the command is always enabled.
        /// </summary>
        public bool CanExecute(object parameter) => canExecute == null || canExecute(parameter);

        public void Execute(object parameter) => execute(parameter);
    }
}

/*
 * ICommand adapter for ribbon buttons that runs a parameterless action and asks an optional
 * predicate whether it may run.
 */
using System;
using System.Windows.Input;

namespace AutoCAD.Extensions.UI.Runtime
{
    public class RibbonCommandHandler : ICommand
    {
        /// <summary>
        /// The last answer CanExecute gave. It starts false, so the first call that returns true
        /// raises CanExecuteChanged.
        /// </summary>
        private bool couldExecute;
        private Action MethodToExecute;
        private Func<Object, Boolean> MethodCanExecute;

        public event EventHandler CanExecuteChanged;

        public RibbonCommandHandler(Action methodToExecute, Func<Object, Boolean> methodCanExecute)
        {
            MethodToExecute = methodToExecute;
            MethodCanExecute = methodCanExecute;
        }

        public RibbonCommandHandler(Action methodToExecute)
        {
            MethodToExecute = methodToExecute;
        }

        public bool CanExecute(object parameter)
        {
            // Without a predicate the command is always enabled.
            var canExecute = MethodCanExecute?.Invoke(parameter) ?? true;
            if (canExecute != couldExecute)
            {
                couldExecute = canExecute;
                // Raised only when the answer flips, so a listener that calls CanExecute again
                // gets the same answer and no further event.
                this.CanExecuteChanged?.Invoke(this, EventArgs.Empty);
            }
            return canExecute;
        }

        public void Execute(object parameter)
        {
            // The parameter is ignored, because the action takes none.
            MethodToExecute.Invoke();
        }
    }
}

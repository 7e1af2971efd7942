/*
 * Relay command that also carries a display name, set after construction, alongside its execute
 * and optional can-execute delegates.
 */
using System;
using GalaSoft.MvvmLight.Command;

namespace TortaTix.Wpf.Asserts.MVVMExtension
{
    public class NamedRelayCommand : RelayCommand
    {
        public NamedRelayCommand(Action execute) : base(execute, false) { }
        
        public NamedRelayCommand(Action execute, Func<bool> canExecute) : base(execute, canExecute, false) { }

        public string CommandName { get; set; }
    }
}

/*
 * Event arguments that bundle a page type, an untyped parameter object and a flag, which is false
 * when the constructor omits it.
 */
using System;

namespace TortaTix.Wpf.Navigation
{
    public class NavigationEventArgs : EventArgs
    {
        public NavigationEventArgs(Type sourcePageType, object parameter, bool isNewHypothese = false)
        {
            SourcePageType = sourcePageType;
            Parameter = parameter;
            IsNewHypothese = isNewHypothese;
        }

        public Type SourcePageType { get; private set; }
        /// <summary>
        /// Unlike SourcePageType, this and IsNewHypothese can be reassigned after construction by
        /// any code holding the instance.
        /// </summary>
        public object Parameter { get; set; }
        public bool IsNewHypothese { get; set; }
    }
}

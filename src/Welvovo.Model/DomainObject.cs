/*
 * Base for model objects that raise PropertyChanged and report validation errors through
 * INotifyDataErrorInfo. On construction it finds every public instance property of the concrete
 * type and gives each an empty internal and external error list. Derived classes supply rules
 * through GetPropertyErrors. GetErrors calls it on demand, stores the result as that property's
 * internal errors, and rebuilds Errors and HasErrors. External errors are pushed in from outside
 * and stay until cleared.
 */
using CsvHelper.Configuration.Attributes;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;

namespace Welvovo.Model
{
    public abstract class DomainObject : INotifyPropertyChanged, INotifyDataErrorInfo
    {
        private bool hasErrors;
        public abstract List<string> GetPropertyErrors(string propertyName);
        readonly List<string> _ignorePropertyList = new List<string>();
        private List<string> errors = new List<string>();
        
        readonly Dictionary<string, List<string>> externalErrors = new Dictionary<string, List<string>>();
        readonly Dictionary<string, List<string>> internalErrors = new Dictionary<string, List<string>>();

        protected DomainObject()
        {
            _ignorePropertyList.Add("Errors");
            _ignorePropertyList.Add("HasErrors");
            _ignorePropertyList.Add("ExternalErrors");
            // GetType() is the runtime type, so properties of derived classes are included;
            // non-public properties are not, and any name without a list is later treated as
            // having no errors.
            var propertyNames = GetType()
                .GetProperties(BindingFlags.Instance | BindingFlags.Public)
                .Select(prop => prop.Name);
            foreach (var propertyName in propertyNames)
            {
                if (!_ignorePropertyList.Contains(propertyName))
                {
                    internalErrors.Add(propertyName, new List<string>());
                    externalErrors.Add(propertyName, new List<string>());
                }
            }
        }

        [NotMapped]
        [Ignore]
        public List<string> Errors
        {
            get => errors;
            set
            {
                if (errors == value) return;
                errors = value;
                NotifyPropertyChanged(nameof(Errors));
            }
        }

        [NotMapped]
        public Dictionary<string, List<string>> ExternalErrors => externalErrors;

        public event EventHandler<DataErrorsChangedEventArgs> ErrorsChanged;
        public event PropertyChangedEventHandler PropertyChanged;

        [NotMapped]
        [Ignore]
        public bool HasErrors
        {
            get => hasErrors;
            set
            {
                if (hasErrors == value) return;
                hasErrors = value;
                NotifyPropertyChanged(nameof(HasErrors));
            }
        }

        /// <summary>
        /// Blank, ignored or untracked names get an empty list. Otherwise that property's stored
        /// internal errors are replaced by a fresh GetPropertyErrors call, so stored errors are
        /// only as current as the last GetErrors call for each property.
        /// </summary>
        public IEnumerable GetErrors(string propertyName)
        {
            if (string.IsNullOrWhiteSpace(propertyName) || _ignorePropertyList.Contains(propertyName) ||
                !internalErrors.ContainsKey(propertyName)) return new List<string>();

            internalErrors[propertyName].Clear();
            internalErrors[propertyName].AddRange(GetPropertyErrors(propertyName));
            // Union drops duplicates: if two properties report the same message, it appears once
            // in Errors. Errors gets a new list on every call, so its reference check passes and
            // PropertyChanged for Errors fires each time.
            Errors = internalErrors
                .SelectMany(err => err.Value)
                .Union(ExternalErrors.SelectMany(err => err.Value))
                .ToList();
            HasErrors = Errors.Any();
            // The property's internal and external messages are joined with newlines into one
            // string, so the result has one element, or none when the property has no errors.
            if (!internalErrors[propertyName].Any() && !ExternalErrors[propertyName].Any()) return new List<string>();
            return new List<string>
            {
                string.Join("\n",
                    internalErrors[propertyName]
                        .Union(ExternalErrors[propertyName])
                        .ToList())
            };
        }

        protected void RaiseErrorsChanged(string propertyName)
        {
            ErrorsChanged?.Invoke(this, new DataErrorsChangedEventArgs(propertyName));
        }

        protected void NotifyPropertyChanged([CallerMemberName] string propertyName = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Unknown names and blank messages are ignored. It raises PropertyChanged for the
        /// property, not ErrorsChanged, and Errors and HasErrors are only refreshed by the next
        /// GetErrors call.
        /// </summary>
        public void AddExternalError(string propertyName, string error)
        {
            if (ExternalErrors.ContainsKey(propertyName) && !string.IsNullOrWhiteSpace(error))
            {
                ExternalErrors[propertyName].Add(error);
                NotifyPropertyChanged(propertyName);
            }
        }

        /// <summary>
        /// Blank entries are skipped; a null list or unknown name does nothing.
        /// </summary>
        public void AddRangeExternalError(string propertyName, List<string> errors)
        {
            if (ExternalErrors.ContainsKey(propertyName) && errors != null)
            {
                ExternalErrors[propertyName].AddRange(errors.Where(e => !string.IsNullOrWhiteSpace(e)));
                NotifyPropertyChanged(propertyName);
            }
        }

        public void ClearExternalErrors(string propertyName)
        {
            if (ExternalErrors.ContainsKey(propertyName))
            {
                ExternalErrors[propertyName].Clear();
                NotifyPropertyChanged(propertyName);
            }
        }
    }
}

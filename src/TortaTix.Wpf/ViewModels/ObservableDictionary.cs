/*
 * A dictionary that tells WPF bindings about changes: the indexer setter, Add, Remove and Clear
 * run the base operation, then raise a Reset collection change and property changes for Count,
 * Item[], Keys and Values. These members hide rather than override the base ones, so only calls
 * made through this type raise the events.
 */
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// Dictionnaire qui signale ses changements aux liaisons (indexeur, Count, Keys, Values).
    /// </summary>
    public class ObservableDictionary<TKey, TValue> : Dictionary<TKey, TValue>, INotifyCollectionChanged, INotifyPropertyChanged
    {
        public ObservableDictionary() { }

        public ObservableDictionary(IDictionary<TKey, TValue> dictionary) : base(dictionary) { }

        public event NotifyCollectionChangedEventHandler CollectionChanged;

        public event PropertyChangedEventHandler PropertyChanged;

        public new TValue this[TKey key]
        {
            get => base[key];
            set { base[key] = value; OnChanged(); }
        }

        public new void Add(TKey key, TValue value)
        {
            // A duplicate key makes the base Add throw, so OnChanged is skipped.
            base.Add(key, value);
            OnChanged();
        }

        public new bool Remove(TKey key)
        {
            var removed = base.Remove(key);
            // A missing key returns false and raises nothing.
            if (removed) OnChanged();
            return removed;
        }

        public new void Clear()
        {
            base.Clear();
            // Notifies even when the dictionary was already empty.
            OnChanged();
        }

        private void OnChanged()
        {
            // Reset makes listeners re-read the whole collection.
            CollectionChanged?.Invoke(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Count"));
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Item[]"));
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Keys"));
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("Values"));
        }
    }
}

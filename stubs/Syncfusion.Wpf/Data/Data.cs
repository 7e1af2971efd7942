// Stand-in for Syncfusion.Data (not served): record entries of a grid's view, reading a record's property
// by name, and column filter predicates.
using System;
using System.Collections.Generic;
using System.Globalization;

namespace Syncfusion.Data
{
    public interface IPropertyAccessProvider
    {
        object GetValue(object record, string propName);
        object GetFormattedValue(object record, string propName);
    }

    public class PropertyAccessProvider : IPropertyAccessProvider
    {
        public object GetValue(object record, string propName)
        {
            object value = record;
            foreach (string name in propName.Split('.'))
            {
                if (value == null)
                    return null;
                value = value.GetType().GetProperty(name)?.GetValue(value);
            }
            return value;
        }

        public object GetFormattedValue(object record, string propName)
        {
            object value = GetValue(record, propName);
            return value is IFormattable formattable ? formattable.ToString(null, CultureInfo.CurrentCulture) : value?.ToString();
        }
    }

    public class NodeEntry
    {
        public virtual bool IsRecords => false;
    }

    public class RecordEntry : NodeEntry
    {
        public RecordEntry(object data)
        {
            Data = data;
        }

        public object Data { get; set; }

        public override bool IsRecords => true;
    }

    public class Group
    {
        public List<NodeEntry> DisplayElements { get; } = new List<NodeEntry>();
    }

    public enum FilterBehavior { StronglyTyped, StringTyped }

    public enum FilterType { Equals, NotEquals, LessThan, LessThanOrEqual, GreaterThan, GreaterThanOrEqual, Contains, StartsWith, EndsWith }

    public class FilterPredicate
    {
        public FilterBehavior FilterBehavior { get; set; }
        public FilterType FilterType { get; set; }
        public object FilterValue { get; set; }
    }
}

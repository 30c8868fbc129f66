// Stand-in built on System.Windows.Forms for the add-in's build and tests; it is not the real control library.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using Syncfusion.WinForms.DataGrid;

namespace Syncfusion.Data
{
    public enum UnboundActions { QueryData }

    public class RecordEntry
    {
        internal RecordEntry(object data) { Data = data; }
        public object Data { get; }
    }

    public class RecordsList : List<RecordEntry>
    {
        internal RecordsList(IEnumerable<RecordEntry> items) : base(items) { }
    }

    public class Group
    {
        internal Group(object key, RecordsList records) { Key = key; Records = records; }
        public object Key { get; }
        /// <summary>Sub-groups in display order (set on the top-level group).</summary>
        public List<Group> Groups { get; } = new List<Group>();
        public RecordsList Records { get; }
        public int ItemsCount => Records.Count;
    }

    /// <summary>
    /// Filtered, sorted and grouped view of a grid's or a list's source. Computed on demand, so it always
    /// reflects the current source, including rows added after the filter was set.
    /// </summary>
    public class CollectionViewAdv
    {
        readonly SfDataGrid grid;
        readonly Action changed;
        IEnumerable source;
        Predicate<object> filter;
        RecordsList records;
        Group top;

        internal CollectionViewAdv(IEnumerable source, SfDataGrid grid, Action changed)
        {
            this.grid = grid;
            this.changed = changed;
            this.source = source;
            if (source is INotifyCollectionChanged n) n.CollectionChanged += SourceChanged;
        }

        internal IEnumerable Source
        {
            get => source;
            set
            {
                if (source is INotifyCollectionChanged o) o.CollectionChanged -= SourceChanged;
                source = value;
                if (source is INotifyCollectionChanged n) n.CollectionChanged += SourceChanged;
                Refresh();
            }
        }

        void SourceChanged(object sender, NotifyCollectionChangedEventArgs e) => Refresh();

        internal void Detach() { if (source is INotifyCollectionChanged o) o.CollectionChanged -= SourceChanged; }

        internal void Refresh() { records = null; top = null; changed?.Invoke(); }

        public Predicate<object> Filter { get => filter; set { filter = value; Refresh(); } }

        public void RefreshFilter() => Refresh();
        public void RefreshFilter(bool notifyRefresh) => Refresh();

        /// <summary>Every record that passes the filter, in sort order.</summary>
        public RecordsList Records { get { Compute(); return records; } }

        /// <summary>The group of all records when the grid groups by a column, else Nothing.</summary>
        public Group TopLevelGroup { get { Compute(); return top; } }

        void Compute()
        {
            if (records != null) return;
            IEnumerable<object> items = (source ?? new object[0]).Cast<object>().Where(o => filter == null || filter(o)).ToList();
            if (grid != null && grid.SortColumnDescriptions.Count > 0)
            {
                IOrderedEnumerable<object> sorted = null;
                foreach (var s in grid.SortColumnDescriptions)
                {
                    var name = s.ColumnName;
                    var desc = s.SortDirection == ListSortDirection.Descending;
                    Func<object, object> key = o => Prop.Get(o, name);
                    var cmp = Comparer<object>.Create(Prop.Compare);
                    sorted = sorted == null
                        ? (desc ? items.OrderByDescending(key, cmp) : items.OrderBy(key, cmp))
                        : (desc ? sorted.ThenByDescending(key, cmp) : sorted.ThenBy(key, cmp));
                }
                items = sorted;
            }
            records = new RecordsList(items.Select(o => new RecordEntry(o)));
            // Only the first entry in GroupColumnDescriptions is used, and the sub-groups get no
            // nested Groups of their own. SfDataGrid itself groups by every group column, adding
            // one nested level for each.
            var by = grid != null && grid.GroupColumnDescriptions.Count > 0 ? grid.GroupColumnDescriptions[0].ColumnName : null;
            if (by == null) return;
            top = new Group(null, records);
            foreach (var g in records.GroupBy(r => Prop.Get(r.Data, by)).OrderBy(g => g.Key, Comparer<object>.Create(Prop.Compare)))
                top.Groups.Add(new Group(g.Key, new RecordsList(g)));
        }
    }
}

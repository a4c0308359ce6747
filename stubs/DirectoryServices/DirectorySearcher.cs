// Stand-in for Windows' System.DirectoryServices (ADSI), part of stubs/DirectoryServices: searches
// below a directory object, sorted and capped on this side.
using System.Collections;
using System.Collections.Generic;
using Novell.Directory.Ldap;

namespace System.DirectoryServices
{
    public enum SearchScope
    {
        Base = 0,
        OneLevel = 1,
        Subtree = 2
    }

    public enum SortDirection
    {
        Ascending = 0,
        Descending = 1
    }

    public class SortOption
    {
        public SortOption(string propertyName, SortDirection direction)
        {
            PropertyName = propertyName;
            Direction = direction;
        }

        public string PropertyName { get; set; }

        public SortDirection Direction { get; set; }
    }

    public class DirectorySearcher
    {
        public DirectorySearcher(DirectoryEntry searchRoot)
        {
            SearchRoot = searchRoot;
            Filter = "(objectClass=*)";
            SearchScope = SearchScope.Subtree;
            Sort = new SortOption(null, SortDirection.Ascending);
        }

        public DirectoryEntry SearchRoot { get; set; }

        public string Filter { get; set; }

        public SearchScope SearchScope { get; set; }

        /// <summary>The most results returned; 0 returns all.</summary>
        public int SizeLimit { get; set; }

        /// <summary>Kept for callers; every result is read in one go.</summary>
        public int PageSize { get; set; }

        public SortOption Sort { get; set; }

        public SearchResultCollection FindAll()
        {
            var results = new List<SearchResult>();
            foreach (LdapEntry entry in Ldap.Search(SearchRoot.DistinguishedName, (int)SearchScope, Filter, new[] { "*" }))
            {
                results.Add(new SearchResult(entry.DN, Ldap.Attributes(entry)));
            }
            if (!string.IsNullOrEmpty(Sort.PropertyName))
            {
                string name = Sort.PropertyName;
                // ADSI asks the server to sort with its sort control. This stub sorts here by the
                // text of each result's first value, ordinal and ignoring case. Integer values
                // therefore compare as text ("10" before "9"), and results without the property
                // count as "", so they come first when ascending.
                results.Sort((a, b) => string.Compare(a.SortKey(name), b.SortKey(name), StringComparison.OrdinalIgnoreCase));
                if (Sort.Direction == SortDirection.Descending)
                {
                    results.Reverse();
                }
            }
            if (SizeLimit > 0 && results.Count > SizeLimit)
            {
                results.RemoveRange(SizeLimit, results.Count - SizeLimit);
            }
            return new SearchResultCollection(results);
        }

        public SearchResult FindOne()
        {
            SearchResultCollection results = FindAll();
            return results.Count == 0 ? null : results[0];
        }
    }

    public class SearchResultCollection : IEnumerable
    {
        private readonly List<SearchResult> _results;

        internal SearchResultCollection(List<SearchResult> results)
        {
            _results = results;
        }

        public int Count
        {
            get { return _results.Count; }
        }

        public SearchResult this[int index]
        {
            get { return _results[index]; }
        }

        public IEnumerator GetEnumerator()
        {
            return _results.GetEnumerator();
        }
    }

    public class SearchResult
    {
        private readonly string _dn;
        private readonly Dictionary<string, List<object>> _attributes;

        internal SearchResult(string dn, Dictionary<string, List<object>> attributes)
        {
            _dn = dn;
            _attributes = attributes;
        }

        public string Path
        {
            get { return "LDAP://" + _dn; }
        }

        public ResultPropertyCollection Properties
        {
            get { return new ResultPropertyCollection(_attributes); }
        }

        public DirectoryEntry GetDirectoryEntry()
        {
            // In ADSI, the entry from GetDirectoryEntry reads its properties from the server when
            // first used. This stub seeds its cache with the attributes this search returned, so a
            // property the search did not bring back has no values until RefreshCache is called.
            return new DirectoryEntry(_dn, new Dictionary<string, List<object>>(_attributes, StringComparer.OrdinalIgnoreCase));
        }

        internal string SortKey(string name)
        {
            List<object> values;
            return _attributes.TryGetValue(name, out values) && values.Count > 0 ? Convert.ToString(values[0]) : "";
        }
    }

    public class ResultPropertyCollection
    {
        private readonly Dictionary<string, List<object>> _attributes;

        internal ResultPropertyCollection(Dictionary<string, List<object>> attributes)
        {
            _attributes = attributes;
        }

        /// <summary>The values of one property; empty when the result has none.</summary>
        public ResultPropertyValueCollection this[string name]
        {
            get
            {
                List<object> values;
                if (!_attributes.TryGetValue(name, out values))
                {
                    values = new List<object>();
                }
                return new ResultPropertyValueCollection(values);
            }
        }
    }

    public class ResultPropertyValueCollection : IEnumerable
    {
        private readonly List<object> _values;

        internal ResultPropertyValueCollection(List<object> values)
        {
            _values = values;
        }

        public int Count
        {
            get { return _values.Count; }
        }

        public object this[int index]
        {
            get { return _values[index]; }
        }

        public IEnumerator GetEnumerator()
        {
            return _values.GetEnumerator();
        }
    }
}

// Stand-in for Windows' System.DirectoryServices (ADSI), part of stubs/DirectoryServices: one
// directory object, bound by "LDAP://<DN>", "LDAP://<GUID=...>" or, with no path, the domain root.
using System.Collections.Generic;
using System.Text;
using Novell.Directory.Ldap;

namespace System.DirectoryServices
{
    public class DirectoryEntry : IDisposable
    {
        private readonly string _path;
        private string _dn;
        private readonly string _schemaClassName;
        private bool _isNew;
        private Dictionary<string, List<object>> _cache;
        private PropertyCollection _properties;
        internal readonly List<LdapModification> Changes = new List<LdapModification>();

        public DirectoryEntry() : this(null)
        {
        }

        public DirectoryEntry(string path)
        {
            _path = string.IsNullOrEmpty(path) ? null : path;
        }

        internal DirectoryEntry(string dn, Dictionary<string, List<object>> attributes)
        {
            _dn = dn;
            _path = "LDAP://" + dn;
            _cache = attributes;
        }

        internal DirectoryEntry(string dn, string schemaClassName)
        {
            _dn = dn;
            _path = "LDAP://" + dn;
            _schemaClassName = schemaClassName;
            _isNew = true;
            _cache = new Dictionary<string, List<object>>(StringComparer.OrdinalIgnoreCase);
        }

        /// <summary>The distinguished name, found on first use as ADSI binds on first use.</summary>
        internal string DistinguishedName
        {
            get
            {
                if (_dn == null)
                {
                    string path = _path == null ? "" : _path;
                    if (path.StartsWith("LDAP://", StringComparison.OrdinalIgnoreCase))
                    {
                        path = path.Substring(7);
                    }
                    if (path.Length == 0)
                    {
                        _dn = Ldap.DefaultNamingContext;
                    }
                    else if (path.StartsWith("<GUID=", StringComparison.OrdinalIgnoreCase))
                    {
                        List<LdapEntry> found = Ldap.Search(path, LdapConnection.SCOPE_BASE, "(objectClass=*)", new[] { LdapConnection.NO_ATTRS });
                        if (found.Count == 0)
                        {
                            throw new LdapException("There is no such object on the server.", LdapException.NO_SUCH_OBJECT, null);
                        }
                        _dn = found[0].DN;
                    }
                    else
                    {
                        _dn = path;
                    }
                }
                return _dn;
            }
        }

        public string Path
        {
            get { return _path == null ? "LDAP://" + DistinguishedName : _path; }
        }

        public string Name
        {
            // ADSI gives Name as the whole first component of the DN, such as "CN=Jane Doe". This
            // stub strips it to the value alone, "Jane Doe".
            get { return Rdn(DistinguishedName); }
        }

        public Guid Guid
        {
            get
            {
                object value = Properties["objectGUID"].Value;
                if (value == null)
                {
                    throw new InvalidOperationException("The object has no GUID.");
                }
                return new Guid((byte[])value);
            }
        }

        public PropertyCollection Properties
        {
            get
            {
                if (_properties == null)
                {
                    _properties = new PropertyCollection(this);
                }
                return _properties;
            }
        }

        public DirectoryEntries Children
        {
            get { return new DirectoryEntries(this); }
        }

        internal List<object> Values(string name)
        {
            if (_cache == null)
            {
                RefreshCache(new[] { "*" });
            }
            List<object> values;
            if (!_cache.TryGetValue(name, out values))
            {
                values = new List<object>();
                _cache[name] = values;
            }
            return values;
        }

        /// <summary>Reads the named attributes, constructed ones too, into the property cache.</summary>
        public void RefreshCache(string[] propertyNames)
        {
            LdapConnection connection = Ldap.Connection;
            Dictionary<string, List<object>> read = Ldap.Attributes(connection.Read(DistinguishedName, propertyNames));
            if (_cache == null || Array.IndexOf(propertyNames, "*") >= 0)
            {
                _cache = new Dictionary<string, List<object>>(StringComparer.OrdinalIgnoreCase);
            }
            foreach (string name in propertyNames)
            {
                _cache.Remove(name);
            }
            foreach (KeyValuePair<string, List<object>> pair in read)
            {
                _cache[pair.Key] = pair.Value;
            }
        }

        /// <summary>Writes the pending changes, or adds the object when it is new.</summary>
        public void CommitChanges()
        {
            LdapConnection connection = Ldap.Connection;
            if (_isNew)
            {
                var attributes = new LdapAttributeSet();
                attributes.Add(new LdapAttribute("objectClass", _schemaClassName));
                foreach (LdapModification change in Changes)
                {
                    if (change.Attribute.size() > 0)
                    {
                        attributes.Add(change.Attribute);
                    }
                }
                connection.Add(new LdapEntry(DistinguishedName, attributes));
                _isNew = false;
            }
            else if (Changes.Count > 0)
            {
                connection.Modify(DistinguishedName, Changes.ToArray());
            }
            Changes.Clear();
            _cache = null;
            _properties = null;
        }

        /// <summary>Deletes the object and everything under it.</summary>
        public void DeleteTree()
        {
            Delete(DistinguishedName);
        }

        private static void Delete(string dn)
        {
            foreach (LdapEntry child in Ldap.Search(dn, LdapConnection.SCOPE_ONE, "(objectClass=*)", new[] { LdapConnection.NO_ATTRS }))
            {
                Delete(child.DN);
            }
            Ldap.Connection.Delete(dn);
        }

        public void MoveTo(DirectoryEntry newParent)
        {
            Ldap.Connection.Rename(DistinguishedName, Rdn(DistinguishedName, true), newParent.DistinguishedName, true);
            _dn = Rdn(DistinguishedName, true) + "," + newParent.DistinguishedName;
        }

        /// <summary>The ADSI method of a user object; of these, SetPassword alone is called.</summary>
        public object Invoke(string methodName, params object[] args)
        {
            // ADSI's Invoke calls any method of the object's ADSI interfaces. This stub throws
            // NotSupportedException for every name but SetPassword, which it carries out as an
            // LDAP replace of unicodePwd with the password wrapped in double quotes and encoded as
            // UTF-16.
            if (!string.Equals(methodName, "SetPassword", StringComparison.OrdinalIgnoreCase))
            {
                throw new NotSupportedException("The method " + methodName + " is not supported.");
            }
            byte[] password = Encoding.Unicode.GetBytes("\"" + Convert.ToString(args[0]) + "\"");
            Ldap.Connection.Modify(DistinguishedName, new LdapModification(LdapModification.REPLACE,
                Ldap.Attribute("unicodePwd", new object[] { password })));
            return null;
        }

        /// <summary>The first component of a DN ("CN=Jane Doe"), or its value alone.</summary>
        private static string Rdn(string dn, bool whole = false)
        {
            int end = 0;
            while (end < dn.Length && dn[end] != ',')
            {
                end += dn[end] == '\\' ? 2 : 1;
            }
            string rdn = dn.Substring(0, Math.Min(end, dn.Length));
            return whole ? rdn : rdn.Substring(rdn.IndexOf('=') + 1);
        }

        /// <summary>
        /// In ADSI, Close and Dispose release the bound object. Both are empty in this stub, where
        /// the entry holds nothing of its own and every call goes through the one connection shared
        /// by Ldap.
        /// </summary>
        public void Close()
        {
        }

        public void Dispose()
        {
        }
    }

    public class DirectoryEntries
    {
        private readonly DirectoryEntry _parent;

        internal DirectoryEntries(DirectoryEntry parent)
        {
            _parent = parent;
        }

        /// <summary>A new child named like "CN=Name"; it is created by its CommitChanges.</summary>
        public DirectoryEntry Add(string name, string schemaClassName)
        {
            return new DirectoryEntry(name + "," + _parent.DistinguishedName, schemaClassName);
        }
    }

    public class PropertyCollection
    {
        private readonly DirectoryEntry _entry;

        internal PropertyCollection(DirectoryEntry entry)
        {
            _entry = entry;
        }

        public PropertyValueCollection this[string propertyName]
        {
            get { return new PropertyValueCollection(_entry, propertyName); }
        }
    }

    /// <summary>
    /// The values of one property. Changes wait for CommitChanges: setting Value or Clear replaces
    /// every value (clearing an absent property succeeds), Add and Remove add or remove one.
    /// </summary>
    public class PropertyValueCollection : Collections.IEnumerable
    {
        private readonly DirectoryEntry _entry;
        private readonly string _name;

        internal PropertyValueCollection(DirectoryEntry entry, string name)
        {
            _entry = entry;
            _name = name;
        }

        private List<object> Values
        {
            get { return _entry.Values(_name); }
        }

        public string PropertyName
        {
            get { return _name; }
        }

        public int Count
        {
            get { return Values.Count; }
        }

        public object this[int index]
        {
            get { return Values[index]; }
        }

        public object Value
        {
            get
            {
                if (Values.Count == 0)
                {
                    return null;
                }
                return Values.Count == 1 ? Values[0] : Values.ToArray();
            }
            set
            {
                var values = new List<object>();
                object[] many = value as object[];
                if (many != null)
                {
                    values.AddRange(many);
                }
                else if (value != null)
                {
                    values.Add(value);
                }
                Change(LdapModification.REPLACE, values, values);
            }
        }

        public void Clear()
        {
            Value = null;
        }

        public int Add(object value)
        {
            var values = new List<object>(Values);
            values.Add(value);
            Change(LdapModification.ADD, new List<object> { value }, values);
            return values.Count - 1;
        }

        public void Remove(object value)
        {
            var values = new List<object>(Values);
            values.Remove(value);
            Change(LdapModification.DELETE, new List<object> { value }, values);
        }

        private void Change(int operation, List<object> sent, List<object> after)
        {
            _entry.Changes.Add(new LdapModification(operation, Ldap.Attribute(_name, sent)));
            Values.Clear();
            Values.AddRange(after);
        }

        public Collections.IEnumerator GetEnumerator()
        {
            return Values.GetEnumerator();
        }
    }
}

// Stand-in for Windows' System.DirectoryServices (ADSI), part of stubs/DirectoryServices: the
// connection to the directory. Server and account are settings read from the environment
// (SYSADMIN_LDAP_SERVER, SYSADMIN_LDAP_PORT, SYSADMIN_LDAP_USER, SYSADMIN_LDAP_PASSWORD); they
// default to the local Samba domain controller that stubs/samba/start provisions.
using System.Collections.Generic;
using System.Globalization;
using Novell.Directory.Ldap;

namespace System.DirectoryServices
{
    internal static class Ldap
    {
        private static readonly object Gate = new object();
        private static string _defaultNamingContext;
        private static Dictionary<string, string> _syntaxes;

        private static string Setting(string name, string fallback)
        {
            string value = Environment.GetEnvironmentVariable(name);
            return string.IsNullOrEmpty(value) ? fallback : value;
        }

        private static LdapConnection _connection;

        /// <summary>
        /// The connection, bound with the configured account. It is shared by every caller, and
        /// made again when it has dropped.
        /// </summary>
        public static LdapConnection Connection
        {
            get
            {
                lock (Gate)
                {
                    if (_connection == null || !_connection.Connected)
                    {
                        var connection = new LdapConnection();
                        connection.Connect(Setting("SYSADMIN_LDAP_SERVER", "localhost"),
                            int.Parse(Setting("SYSADMIN_LDAP_PORT", "389"), CultureInfo.InvariantCulture));
                        connection.Bind(LdapConnection.Ldap_V3, Setting("SYSADMIN_LDAP_USER", "Administrator@EXAMPLE.LOCAL"),
                            Setting("SYSADMIN_LDAP_PASSWORD", "Adm1n!Passw0rd"));
                        _connection = connection;
                    }
                    return _connection;
                }
            }
        }

        public static string DefaultNamingContext
        {
            get
            {
                lock (Gate)
                {
                    if (_defaultNamingContext == null)
                    {
                        _defaultNamingContext = ReadRootDse("defaultNamingContext");
                    }
                    return _defaultNamingContext;
                }
            }
        }

        private static string ReadRootDse(string name)
        {
            return Connection.Read("", new[] { name }).getAttribute(name).StringValue;
        }

        /// <summary>
        /// Runs a search and reads every entry; referrals (such as the Configuration partition met
        /// by a subtree search from the domain root) are skipped.
        /// </summary>
        public static List<LdapEntry> Search(string baseDn, int scope, string filter, string[] attributes)
        {
            var result = new List<LdapEntry>();
            var constraints = new LdapSearchConstraints();
            constraints.ReferralFollowing = false;
            constraints.MaxResults = 0;
            LdapSearchResults found = Connection.Search(baseDn, scope, filter, attributes, false, constraints);
            while (found.hasMore())
            {
                try
                {
                    result.Add(found.next());
                }
                catch (LdapReferralException)
                {
                }
            }
            return result;
        }

        /// <summary>The attribute syntaxes of the directory's schema, by lDAPDisplayName.</summary>
        private static Dictionary<string, string> Syntaxes
        {
            get
            {
                lock (Gate)
                {
                    if (_syntaxes == null)
                    {
                        var syntaxes = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                        string schema = ReadRootDse("schemaNamingContext");
                        foreach (LdapEntry entry in Search(schema, LdapConnection.SCOPE_ONE, "(objectClass=attributeSchema)",
                            new[] { "lDAPDisplayName", "attributeSyntax" }))
                        {
                            syntaxes[entry.getAttribute("lDAPDisplayName").StringValue] = entry.getAttribute("attributeSyntax").StringValue;
                        }
                        _syntaxes = syntaxes;
                    }
                    return _syntaxes;
                }
            }
        }

        /// <summary>
        /// The values of one attribute, typed as ADSI types them: integers as Integer, large
        /// integers as Long, octet strings and SIDs as Byte(), everything else as String.
        /// </summary>
        public static List<object> Values(LdapAttribute attribute)
        {
            var values = new List<object>();
            string syntax;
            Syntaxes.TryGetValue(attribute.Name, out syntax);
            if (syntax == "2.5.5.10" || syntax == "2.5.5.17")
            {
                foreach (sbyte[] value in attribute.ByteValueArray)
                {
                    var bytes = new byte[value.Length];
                    Buffer.BlockCopy(value, 0, bytes, 0, value.Length);
                    values.Add(bytes);
                }
                return values;
            }
            foreach (string value in attribute.StringValueArray)
            {
                if (syntax == "2.5.5.9")
                {
                    values.Add(int.Parse(value, CultureInfo.InvariantCulture));
                }
                else if (syntax == "2.5.5.16")
                {
                    values.Add(long.Parse(value, CultureInfo.InvariantCulture));
                }
                else
                {
                    values.Add(value);
                }
            }
            return values;
        }

        /// <summary>The attributes of an entry by name, each with its typed values.</summary>
        public static Dictionary<string, List<object>> Attributes(LdapEntry entry)
        {
            var result = new Dictionary<string, List<object>>(StringComparer.OrdinalIgnoreCase);
            foreach (LdapAttribute attribute in entry.getAttributeSet())
            {
                result[attribute.Name] = Values(attribute);
            }
            return result;
        }

        /// <summary>One value as the directory takes it.</summary>
        public static LdapAttribute Attribute(string name, IEnumerable<object> values)
        {
            var attribute = new LdapAttribute(name);
            foreach (object value in values)
            {
                byte[] bytes = value as byte[];
                if (bytes != null)
                {
                    var signed = new sbyte[bytes.Length];
                    Buffer.BlockCopy(bytes, 0, signed, 0, bytes.Length);
                    attribute.addValue(signed);
                }
                else if (value is bool)
                {
                    attribute.addValue((bool)value ? "TRUE" : "FALSE");
                }
                else
                {
                    attribute.addValue(Convert.ToString(value, CultureInfo.InvariantCulture));
                }
            }
            return attribute;
        }
    }
}

// Stand-in for System.DirectoryServices.Protocols (an LDAP bind to the directory, as
// 002_ICDAS3ServerService/src/clsLogin.vb checks a sign-in): Mono's LdapConnection throws
// NotImplementedException. Bind checks the credential against a users file instead of a server.
// The file is the appSetting DirectoryUsersFile (a relative path is taken from the program's
// folder), else the environment variable ICDAS_DIRECTORY_USERS, else /tmp/icdas-directory-users.txt.
// One user a line, "user:password" or "DOMAIN\user:password" ('#' starts a comment line; the
// password is everything after the first ':'). A line without a domain matches any domain; a line
// with one matches only the credential's domain (NetworkCredential.Domain, or the part of a user
// name "DOMAIN\user" or "user@DOMAIN"). User and domain ignore case, the password does not.
// A wrong password, an unknown user or an empty password fails as a real bind does: LdapException
// "The supplied credential is invalid." (ErrorCode 49); no users file gives "The LDAP server is
// unavailable." (ErrorCode 81). The server named in LdapDirectoryIdentifier is not used.
using System;
using System.Configuration;
using System.IO;
using System.Net;

namespace System.DirectoryServices.Protocols
{
    public enum AuthType { Anonymous = 0, Basic = 1, Negotiate = 2, Ntlm = 3, Digest = 4, Sicily = 5, Dpa = 6, Msn = 7, External = 8, Kerberos = 9 }

    public class DirectoryException : Exception
    {
        public DirectoryException() { }
        public DirectoryException(string message) : base(message) { }
    }

    public class LdapException : DirectoryException
    {
        public LdapException() { }
        public LdapException(string message) : base(message) { }
        public LdapException(int errorCode, string message) : base(message) { ErrorCode = errorCode; }
        public int ErrorCode { get; }
        public string ServerErrorMessage { get; }
    }

    public class LdapDirectoryIdentifier
    {
        public LdapDirectoryIdentifier(string server, bool fullyQualifiedDnsHostName, bool connectionless)
        {
            Servers = server == null ? new string[0] : new[] { server };
            FullyQualifiedDnsHostName = fullyQualifiedDnsHostName;
            Connectionless = connectionless;
        }
        public string[] Servers { get; }
        public bool FullyQualifiedDnsHostName { get; }
        public bool Connectionless { get; }
    }

    public class LdapConnection : IDisposable
    {
        NetworkCredential credential;
        bool disposed;

        public LdapConnection(LdapDirectoryIdentifier identifier) { Directory = identifier; }
        public LdapDirectoryIdentifier Directory { get; }
        public NetworkCredential Credential { set { credential = value; } }
        public AuthType AuthType { get; set; } = AuthType.Negotiate;

        public void Bind() { Bind(credential); }

        public void Bind(NetworkCredential newCredential)
        {
            if (disposed) throw new ObjectDisposedException(GetType().Name);
            if (AuthType == AuthType.Anonymous) return;
            string file = UsersFile();
            if (!File.Exists(file)) throw new LdapException(81, "The LDAP server is unavailable.");
            if (newCredential == null || !Known(file, newCredential))
                throw new LdapException(49, "The supplied credential is invalid.");
        }

        public void Dispose() { disposed = true; }

        static string UsersFile()
        {
            string file = ConfigurationManager.AppSettings["DirectoryUsersFile"];
            if (!string.IsNullOrEmpty(file)) return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file);
            file = Environment.GetEnvironmentVariable("ICDAS_DIRECTORY_USERS");
            return string.IsNullOrEmpty(file) ? "/tmp/icdas-directory-users.txt" : file;
        }

        static bool Known(string file, NetworkCredential c)
        {
            string user = c.UserName ?? "", domain = c.Domain ?? "", password = c.Password ?? "";
            int i = user.IndexOf('\\'), at = user.IndexOf('@');
            if (i >= 0) { domain = user.Substring(0, i); user = user.Substring(i + 1); }
            else if (at >= 0) { domain = user.Substring(at + 1); user = user.Substring(0, at); }
            if (user == "" || password == "") return false;
            foreach (string raw in File.ReadAllLines(file))
            {
                string line = raw;
                int colon = line.IndexOf(':');
                if (line.TrimStart().StartsWith("#") || colon < 0) continue;
                string name = line.Substring(0, colon).Trim(), lineDomain = null;
                int slash = name.IndexOf('\\');
                if (slash >= 0) { lineDomain = name.Substring(0, slash); name = name.Substring(slash + 1); }
                if (string.Equals(name, user, StringComparison.OrdinalIgnoreCase)
                    && (lineDomain == null || string.Equals(lineDomain, domain, StringComparison.OrdinalIgnoreCase))
                    && line.Substring(colon + 1) == password)
                    return true;
            }
            return false;
        }
    }
}

// Stands in for the vendor's e-file web service, which cannot be had here: a small HTTP server on
// 127.0.0.1 that creates e-file accounts, signs them in (a wrong password is refused), accepts
// submitted forms and reports each one's status, and accepts an exported payer list. It keeps its
// data in one file. It files nothing with anyone: a submitted form stays "Received" (or becomes
// "Accepted" after --accept-after seconds); one whose taxpayer numbers are not 9 digits is "Rejected".
//
//   mono EfileService.exe <port> [data file] [--accept-after SECONDS]
//
// The data file defaults to EfileService.xml in the working folder. Requests are form-encoded
// POSTs (GET for the lists and pages); answers are "name=value" lines, tab-separated rows, or HTML.
//   POST /account/create  userId password firstName lastName company email phone
//   POST /account/login   userId password                -> token=... and the account's details
//   POST /forms/submit    token formType recordId payerName payerTin recipientName recipientTin fields
//   GET  /forms/status?token=...                         -> id formType recordId payer recipient status reason submitted
//   POST /payers/export   token data (tab-separated, first line the column names)
//   GET  /site?token=...  and  /settings?token=...       -> the account's dashboard and settings pages
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Xml.Serialization;

namespace EfileService
{
    /// <summary>
    /// Main reads the port, the optional data file and --accept-after, and Server loads the Store
    /// from that XML file. A background thread then takes each request and hands it to the thread
    /// pool. Handle reads the form values from the query, or for a POST from the body instead, and
    /// runs the matching handler inside one lock, so handlers use the Store and the sign-in tokens
    /// one at a time. A thrown exception becomes a 500 answer carrying its message. Every change to
    /// accounts, submissions or exports is written to a .tmp file, which then replaces the data
    /// file. Tokens are kept only in memory, so a restart signs every account out.
    /// </summary>
    public class Account
    {
        public string UserId, PasswordHash, Salt, FirstName, LastName, Company, Email, Phone;
        public DateTime Created;
    }

    public class Submission
    {
        public int Id;
        public string UserId, FormType, RecordId, PayerName, PayerTin, RecipientName, RecipientTin, Fields, Status, Reason;
        public DateTime Submitted;
    }

    public class PayerExport
    {
        public string UserId;
        public DateTime Exported;
        public int Payers, Recipients;
        public List<string> Lines = new List<string>();
    }

    public class Store
    {
        public List<Account> Accounts = new List<Account>();
        public List<Submission> Submissions = new List<Submission>();
        public List<PayerExport> Exports = new List<PayerExport>();
    }

    public sealed class Server : IDisposable
    {
        private readonly HttpListener _listener = new HttpListener();
        private readonly string _dataFile;
        private readonly int _acceptAfter;
        private readonly Dictionary<string, string> _tokens = new Dictionary<string, string>();
        private readonly object _lock = new object();
        private Store _store;

        public Server(int port, string dataFile, int acceptAfterSeconds = 0)
        {
            _dataFile = Path.GetFullPath(dataFile);
            _acceptAfter = acceptAfterSeconds;
            _store = File.Exists(_dataFile) ? Load() : new Store();
            _listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
        }

        public void Start()
        {
            _listener.Start();
            new Thread(Loop) { IsBackground = true }.Start();
        }

        public void Dispose()
        {
            try { _listener.Stop(); _listener.Close(); } catch (ObjectDisposedException) { }
        }

        private Store Load()
        {
            using (var s = File.OpenRead(_dataFile)) return (Store)new XmlSerializer(typeof(Store)).Deserialize(s);
        }

        private void Save()
        {
            var tmp = _dataFile + ".tmp";
            using (var s = File.Create(tmp)) new XmlSerializer(typeof(Store)).Serialize(s, _store);
            if (File.Exists(_dataFile)) File.Delete(_dataFile);
            File.Move(tmp, _dataFile);
        }

        private void Loop()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext ctx;
                try { ctx = _listener.GetContext(); } catch (Exception) { return; }
                ThreadPool.QueueUserWorkItem(_ => Handle(ctx));
            }
        }

        private void Handle(HttpListenerContext ctx)
        {
            int code = 200;
            string body, type = "text/plain";
            try
            {
                var req = ctx.Request;
                var f = ParseForm(req.Url.Query.TrimStart('?'));
                if (req.HttpMethod == "POST")
                    using (var r = new StreamReader(req.InputStream, Encoding.UTF8)) f = ParseForm(r.ReadToEnd());
                lock (_lock)
                {
                    switch (req.Url.AbsolutePath.TrimEnd('/'))
                    {
                        case "/account/create": code = CreateAccount(f, out body); break;
                        case "/account/login": code = Login(f, out body); break;
                        case "/forms/submit": code = Submit(f, out body); break;
                        case "/forms/status": code = Status(f, out body); break;
                        case "/payers/export": code = Export(f, out body); break;
                        case "/site": code = Page(f, false, out body); type = "text/html"; break;
                        case "/settings": code = Page(f, true, out body); type = "text/html"; break;
                        default: code = 404; body = "Not found."; break;
                    }
                }
            }
            catch (Exception ex)
            {
                code = 500;
                body = ex.Message;
            }
            var bytes = Encoding.UTF8.GetBytes(body);
            ctx.Response.StatusCode = code;
            ctx.Response.ContentType = type + "; charset=utf-8";
            ctx.Response.ContentLength64 = bytes.Length;
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
            ctx.Response.Close();
        }

        // Form-encoded values (System.Web is left out: under Mono it takes over the host's configuration).
        private static NameValueCollection ParseForm(string text)
        {
            var values = new NameValueCollection();
            foreach (var pair in text.Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
            {
                var i = pair.IndexOf('=');
                values.Add(WebUtility.UrlDecode(i < 0 ? pair : pair.Substring(0, i)), i < 0 ? "" : WebUtility.UrlDecode(pair.Substring(i + 1)));
            }
            return values;
        }

        private static string Hash(string salt, string password)
        {
            using (var sha = SHA256.Create())
                return Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(salt + "|" + password)));
        }

        private static string FormValue(NameValueCollection f, string name) => (f[name] ?? "").Trim();

        private int CreateAccount(NameValueCollection f, out string body)
        {
            var userId = FormValue(f, "userId");
            var password = f["password"] ?? "";
            if (userId == "" || password.Length < 6 || FormValue(f, "email") == "")
            {
                body = "A user ID, an e-mail address and a password of at least 6 characters are required.";
                return 400;
            }
            if (_store.Accounts.Any(a => string.Equals(a.UserId, userId, StringComparison.OrdinalIgnoreCase)))
            {
                body = "The user ID " + userId + " is taken.";
                return 409;
            }
            var salt = Guid.NewGuid().ToString("N");
            var account = new Account
            {
                UserId = userId, Salt = salt, PasswordHash = Hash(salt, password), FirstName = FormValue(f, "firstName"),
                LastName = FormValue(f, "lastName"), Company = FormValue(f, "company"), Email = FormValue(f, "email"), Phone = FormValue(f, "phone"),
                Created = DateTime.UtcNow
            };
            _store.Accounts.Add(account);
            Save();
            body = "userId=" + userId + "\ncreated=" + account.Created.ToString("u");
            return 200;
        }

        private int Login(NameValueCollection f, out string body)
        {
            var account = _store.Accounts.FirstOrDefault(a => string.Equals(a.UserId, FormValue(f, "userId"), StringComparison.OrdinalIgnoreCase));
            if (account == null || account.PasswordHash != Hash(account.Salt, f["password"] ?? ""))
            {
                body = "The user ID or the password is wrong.";
                return 401;
            }
            var token = Guid.NewGuid().ToString("N");
            _tokens[token] = account.UserId;
            body = "token=" + token + "\nuserId=" + account.UserId + "\nfirstName=" + account.FirstName + "\nlastName=" + account.LastName +
                   "\ncompany=" + account.Company + "\nemail=" + account.Email + "\nphone=" + account.Phone + "\ncreated=" + account.Created.ToString("u");
            return 200;
        }

        private Account SignedIn(NameValueCollection f)
        {
            return _tokens.TryGetValue(FormValue(f, "token"), out var userId) ? _store.Accounts.First(a => a.UserId == userId) : null;
        }

        private static bool IsTin(string tin) => tin.Count(char.IsDigit) == 9 && tin.All(c => char.IsDigit(c) || c == '-');

        private int Submit(NameValueCollection f, out string body)
        {
            var account = SignedIn(f);
            if (account == null) { body = "Sign in first."; return 401; }
            var s = new Submission
            {
                UserId = account.UserId, FormType = FormValue(f, "formType"), RecordId = FormValue(f, "recordId"), PayerName = FormValue(f, "payerName"),
                PayerTin = FormValue(f, "payerTin"), RecipientName = FormValue(f, "recipientName"), RecipientTin = FormValue(f, "recipientTin"),
                Fields = f["fields"] ?? "", Submitted = DateTime.UtcNow, Status = "Received", Reason = ""
            };
            if (s.FormType == "" || s.RecordId == "") { body = "A form type and a record id are required."; return 400; }
            if (_store.Submissions.Any(x => x.UserId == s.UserId && x.FormType == s.FormType && x.RecordId == s.RecordId && x.Status != "Rejected"))
            {
                body = "This " + s.FormType + " form was e-filed already.";
                return 409;
            }
            if (!IsTin(s.PayerTin) || !IsTin(s.RecipientTin))
            {
                s.Status = "Rejected";
                s.Reason = "The payer's and the recipient's taxpayer numbers must have 9 digits.";
            }
            s.Id = _store.Submissions.Count == 0 ? 1 : _store.Submissions.Max(x => x.Id) + 1;
            _store.Submissions.Add(s);
            Save();
            body = "id=" + s.Id + "\nstatus=" + s.Status + "\nreason=" + s.Reason;
            return 200;
        }

        private List<Submission> SubmissionsOf(Account account)
        {
            var list = _store.Submissions.Where(x => x.UserId == account.UserId).OrderBy(x => x.Id).ToList();
            if (_acceptAfter > 0 && list.Any(x => x.Status == "Received" && (DateTime.UtcNow - x.Submitted).TotalSeconds >= _acceptAfter))
            {
                foreach (var x in list.Where(x => x.Status == "Received" && (DateTime.UtcNow - x.Submitted).TotalSeconds >= _acceptAfter))
                    x.Status = "Accepted";
                Save();
            }
            return list;
        }

        private static string Clean(string s) => (s ?? "").Replace('\t', ' ').Replace('\r', ' ').Replace('\n', ' ');

        private int Status(NameValueCollection f, out string body)
        {
            var account = SignedIn(f);
            if (account == null) { body = "Sign in first."; return 401; }
            body = string.Join("\n", SubmissionsOf(account).Select(x => string.Join("\t", x.Id.ToString(), Clean(x.FormType), Clean(x.RecordId),
                Clean(x.PayerName), Clean(x.RecipientName), x.Status, Clean(x.Reason), x.Submitted.ToString("u"))));
            return 200;
        }

        private int Export(NameValueCollection f, out string body)
        {
            var account = SignedIn(f);
            if (account == null) { body = "Sign in first."; return 401; }
            var lines = (f["data"] ?? "").Replace("\r", "").Split('\n').Where(l => l.Trim() != "").ToList();
            var header = lines.Count == 0 ? new List<string>() : lines[0].Split('\t').ToList();
            int payer = header.IndexOf("PayerName"), payerTin = header.IndexOf("PayerTin"), recipient = header.IndexOf("RecipientName");
            if (payer < 0 || payerTin < 0 || recipient < 0)
            {
                body = "The payer list needs the columns PayerName, PayerTin and RecipientName.";
                return 400;
            }
            var rows = lines.Skip(1).Select(l => l.Split('\t')).Where(r => r.Length == header.Count).ToList();
            var export = new PayerExport
            {
                UserId = account.UserId, Exported = DateTime.UtcNow, Lines = lines,
                Payers = rows.Select(r => r[payer] + "\t" + r[payerTin]).Distinct().Count(),
                Recipients = rows.Count(r => r[recipient].Trim() != "")
            };
            _store.Exports.RemoveAll(x => x.UserId == account.UserId);
            _store.Exports.Add(export);
            Save();
            body = "payers=" + export.Payers + "\nrecipients=" + export.Recipients;
            return 200;
        }

        private int Page(NameValueCollection f, bool settings, out string body)
        {
            var account = SignedIn(f);
            if (account == null) { body = "<html><body><p>Sign in from the program first.</p></body></html>"; return 401; }
            Func<string, string> h = WebUtility.HtmlEncode;
            var sb = new StringBuilder("<html><head><title>E-file " + (settings ? "settings" : "dashboard") + "</title></head><body>");
            if (settings)
            {
                sb.Append("<h1>Account settings</h1><table>");
                sb.Append("<tr><td>User ID</td><td>" + h(account.UserId) + "</td></tr>");
                sb.Append("<tr><td>Name</td><td>" + h(account.FirstName + " " + account.LastName) + "</td></tr>");
                sb.Append("<tr><td>Company</td><td>" + h(account.Company) + "</td></tr>");
                sb.Append("<tr><td>E-mail</td><td>" + h(account.Email) + "</td></tr>");
                sb.Append("<tr><td>Phone</td><td>" + h(account.Phone) + "</td></tr>");
                sb.Append("<tr><td>Created</td><td>" + account.Created.ToString("u") + "</td></tr></table>");
            }
            else
            {
                sb.Append("<h1>E-file dashboard of " + h(account.UserId) + "</h1><table border=\"1\">");
                sb.Append("<tr><th>#</th><th>Form</th><th>Payer</th><th>Recipient</th><th>Status</th><th>Submitted (UTC)</th></tr>");
                foreach (var x in SubmissionsOf(account))
                    sb.Append("<tr><td>" + x.Id + "</td><td>" + h(x.FormType) + "</td><td>" + h(x.PayerName) + "</td><td>" + h(x.RecipientName) +
                              "</td><td>" + h(x.Status + (x.Reason == "" ? "" : ": " + x.Reason)) + "</td><td>" + x.Submitted.ToString("u") + "</td></tr>");
                sb.Append("</table>");
                var export = _store.Exports.FirstOrDefault(x => x.UserId == account.UserId);
                sb.Append(export == null ? "<p>No payer list exported.</p>"
                    : "<p>Payer list exported " + export.Exported.ToString("u") + ": " + export.Payers + " payers, " + export.Recipients + " recipients.</p>");
            }
            body = sb.Append("</body></html>").ToString();
            return 200;
        }
    }

    internal static class Program
    {
        private static int Main(string[] args)
        {
            var rest = args.ToList();
            int acceptAfter = 0;
            int i = rest.IndexOf("--accept-after");
            if (i >= 0)
            {
                if (i + 1 >= rest.Count || !int.TryParse(rest[i + 1], out acceptAfter)) return Usage();
                rest.RemoveRange(i, 2);
            }
            if (rest.Count < 1 || !int.TryParse(rest[0], out int port)) return Usage();
            var server = new Server(port, rest.Count > 1 ? rest[1] : "EfileService.xml", acceptAfter);
            server.Start();
            Console.WriteLine("E-file service stand-in on http://127.0.0.1:" + port + "/");
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }

        private static int Usage()
        {
            Console.Error.WriteLine("usage: EfileService.exe <port> [data file] [--accept-after SECONDS]");
            return 2;
        }
    }
}

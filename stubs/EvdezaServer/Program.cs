// Stand-in for the Evdeza web services that MyEvdezaPlugin calls: accounts (login, logout), docs (listing, upload,
// download, save, versions, share details), sheet and writer (download, versions, permission, share lists, save).
// One HttpListener on http://127.0.0.1:PORT/ answers all four base URLs; set the plugin's registry values accountsurl,
// docsserver, sheetserver and writerserver to that URL (with the trailing "/"). The paths of the four services differ,
// except "api/private/xml/share/<id>", which is answered in the sheet shape (R4) or the writer shape (R5) by the stored
// serviceType of the document (zohosheet / zw). Requests R1..R20 and their reply shapes are those the plugin sends and
// parses (commonmodule.vb, sheetmodule.vb, writermodule.vb, AddinModule.*.vb); values arrive raw, not URL-encoded.
//
// Usage: EvdezaServer [--port N] [--data DIR] [seed options...]   (defaults: port 8790, data ./evdeza-data)
//   --user name:password                      add or update a user (repeatable)
//   --doc owner:folderid:servicetype:file     import a local file as a new document (upload | zohosheet | zw), as the
//                                             web site would create one (sheet and writer documents are named
//                                             without the extension, which the plugin appends); adds a new document
//                                             on every start; prints "doc <id> <name>"
//   --share owner:doc:touser:permission       share the owner's document (id or name) with touser; permission is
//                                             readonly, readwrite or coowner; touser may be an e-mail address
//   --readonly owner:doc                      mark a document read-only (every save is refused as read-only)
//   --checkout owner:doc:byuser               mark a document checked out by byuser (saves by others are refused)
// Seed options run in order after --port/--data are known, then the server listens until killed.
//
// Stored state under DATA (the same state the seed options write, and may also be edited by hand):
//   .users                  lines name:password            .tickets/<ticket>   the signed-in user's name
//   .lastid                 counter for document and share ids (D<n>, S<n>)
//   <user>/folder/[<folderid>/]<docid>/   one document: "name", "type" (absent = upload), versions as files
//       "1.0", "1.1", ... (the highest is current), "shares" (lines shareid TAB touser TAB permission),
//       flag file "readonly" (present = read-only), "checkedout" (holds the user who checked it out).
// Folder id "folder" is the user's top folder: listing it lists every folder below it and the documents shared to
// the user; an upload with fid empty or "folder" goes to the top folder.
// Errors: XML endpoints answer 200 with <response><error><code>N</code></error></response>; JSON and download
// endpoints answer an HTTP error status with the same body; *.im saves answer text.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace EvdezaServer
{
	class Err : Exception
	{
		public readonly string Code;
		public Err(string code) : base("error " + code) { Code = code; }
	}

	static class Program
	{
		static string data;

		static int Main(string[] args)
		{
			int port = 8790;
			data = "evdeza-data";
			var seeds = new List<string[]>();
			for (int i = 0; i < args.Length; i += 2)
			{
				if (i + 1 >= args.Length) return Usage("missing value for " + args[i]);
				if (args[i] == "--port") port = int.Parse(args[i + 1]);
				else if (args[i] == "--data") data = args[i + 1];
				else if (new[] { "--user", "--doc", "--share", "--readonly", "--checkout" }.Contains(args[i])) seeds.Add(new[] { args[i], args[i + 1] });
				else return Usage("unknown option " + args[i]);
			}
			data = Path.GetFullPath(data);
			Directory.CreateDirectory(Path.Combine(data, ".tickets"));
			try
			{
				foreach (var s in seeds) Seed(s[0], s[1]);
			}
			catch (Exception ex) { return Usage(ex.Message); }
			var listener = new HttpListener();
			listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
			listener.Start();
			Console.WriteLine("EvdezaServer listening on http://127.0.0.1:" + port + "/ data " + data);
			while (true)
			{
				var c = listener.GetContext();
				try { Handle(c); }
				catch (Exception ex) { Console.Error.WriteLine(ex); try { c.Response.Abort(); } catch { } }
			}
		}

		static int Usage(string message)
		{
			Console.Error.WriteLine(message + "\nusage: EvdezaServer [--port N] [--data DIR] [--user name:password] [--doc owner:folderid:servicetype:file] [--share owner:doc:touser:permission] [--readonly owner:doc] [--checkout owner:doc:byuser]");
			return 2;
		}

		// ---- seeding ----

		static void Seed(string opt, string v)
		{
			var p = v.Split(':');
			switch (opt)
			{
				case "--user":
					int c = v.IndexOf(':');
					string name = c < 0 ? "" : v.Substring(0, c);
					if (!SafeName(name)) throw new Exception("bad user " + v);
					var users = Users();
					users[name] = v.Substring(c + 1);
					File.WriteAllLines(Path.Combine(data, ".users"), users.Select(u => u.Key + ":" + u.Value));
					break;
				case "--doc":
					p = v.Split(new[] { ':' }, 4);
					if (p.Length < 4 || !Users().ContainsKey(p[0]) || !new[] { "upload", "zohosheet", "zw" }.Contains(p[2])) throw new Exception("bad --doc " + v);
					string docName = p[2] == "upload" ? Path.GetFileName(p[3]) : Path.GetFileNameWithoutExtension(p[3]);
					string dir = NewDoc(p[0], p[1], docName, p[2], File.ReadAllBytes(p[3]));
					Console.WriteLine("doc " + Path.GetFileName(dir) + " " + docName);
					break;
				case "--share":
					if (p.Length < 4) throw new Exception("bad --share " + v);
					string perm = p[p.Length - 1].ToLowerInvariant();
					if (perm != "readonly" && perm != "readwrite" && perm != "coowner") throw new Exception("bad permission " + perm);
					string d = Owned(p[0], string.Join(":", p, 1, p.Length - 3));
					var shares = Shares(d).Where(s => s[1] != p[p.Length - 2]).ToList();
					shares.Add(new[] { NextId("S"), p[p.Length - 2], perm });
					SaveShares(d, shares);
					break;
				case "--readonly":
					File.WriteAllText(Path.Combine(Owned(p[0], string.Join(":", p, 1, p.Length - 1)), "readonly"), "");
					break;
				case "--checkout":
					if (p.Length < 3) throw new Exception("bad --checkout " + v);
					File.WriteAllText(Path.Combine(Owned(p[0], string.Join(":", p, 1, p.Length - 2)), "checkedout"), p[p.Length - 1]);
					break;
			}
		}

		static string Owned(string owner, string doc)
		{
			string d = AllDocs(FolderDir(owner, "folder")).FirstOrDefault(x => Path.GetFileName(x) == doc || Name(x) == doc);
			if (d == null) throw new Exception("no document " + doc + " of " + owner);
			return d;
		}

		// ---- stored state ----

		static bool SafeName(string s) => s != "" && !s.StartsWith(".") && s.IndexOfAny(new[] { '/', '\\', ':', '*', '?' }) < 0;

		static Dictionary<string, string> Users()
		{
			string f = Path.Combine(data, ".users");
			var users = new Dictionary<string, string>();
			if (File.Exists(f))
				foreach (var l in File.ReadAllLines(f).Where(l => l.Contains(':')))
					users[l.Substring(0, l.IndexOf(':'))] = l.Substring(l.IndexOf(':') + 1);
			return users;
		}

		static string NextId(string prefix)
		{
			string f = Path.Combine(data, ".lastid");
			int n = File.Exists(f) ? int.Parse(File.ReadAllText(f).Trim()) + 1 : 1;
			File.WriteAllText(f, n.ToString());
			return prefix + n;
		}

		static string FolderDir(string user, string fid)
		{
			string top = Path.Combine(data, user, "folder");
			if (string.IsNullOrEmpty(fid) || fid == "folder") return top;
			if (!SafeName(fid)) throw new Err("2832");
			return Path.Combine(top, fid);
		}

		static IEnumerable<string> AllDocs(string root) =>
			Directory.Exists(root) ? Directory.GetDirectories(root, "*", SearchOption.AllDirectories).Where(d => File.Exists(Path.Combine(d, "name"))) : new string[0];

		static string NewDoc(string user, string fid, string name, string type, byte[] content)
		{
			string dir = Path.Combine(FolderDir(user, fid), NextId("D"));
			Directory.CreateDirectory(dir);
			File.WriteAllText(Path.Combine(dir, "name"), name);
			if (type != "upload") File.WriteAllText(Path.Combine(dir, "type"), type);
			File.WriteAllBytes(Path.Combine(dir, "1.0"), content);
			return dir;
		}

		static string Name(string dir) => File.ReadAllText(Path.Combine(dir, "name"));
		static string Type(string dir) => File.Exists(Path.Combine(dir, "type")) ? File.ReadAllText(Path.Combine(dir, "type")).Trim() : "upload";
		static string Owner(string dir) => dir.Substring(data.Length + 1).Split(Path.DirectorySeparatorChar)[0];
		static string Hex(string s) => BitConverter.ToString(Encoding.UTF8.GetBytes(s)).Replace("-", "");

		static string FolderId(string dir)
		{
			string parent = Path.GetDirectoryName(dir), top = FolderDir(Owner(dir), "folder");
			return parent == top ? "folder" : parent.Substring(top.Length + 1);
		}

		static int Minor(string v) => int.TryParse(v.StartsWith("1.") ? v.Substring(2) : "x", out int n) ? n : -1;

		// Version names, newest first.
		static List<string> Versions(string dir) =>
			Directory.GetFiles(dir).Select(Path.GetFileName).Where(v => Minor(v) >= 0).OrderByDescending(Minor).ToList();

		static string Current(string dir) => Path.Combine(dir, Versions(dir)[0]);

		static long Ms(string file) => (long)(File.GetLastWriteTimeUtc(file) - new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalMilliseconds;

		static string AddVersion(string dir, byte[] content)
		{
			string v = "1." + (Minor(Versions(dir)[0]) + 1);
			File.WriteAllBytes(Path.Combine(dir, v), content);
			return v;
		}

		static List<string[]> Shares(string dir)
		{
			string f = Path.Combine(dir, "shares");
			return File.Exists(f) ? File.ReadAllLines(f).Where(l => l != "").Select(l => l.Split('\t')).ToList() : new List<string[]>();
		}

		static void SaveShares(string dir, List<string[]> shares) =>
			File.WriteAllLines(Path.Combine(dir, "shares"), shares.Select(s => string.Join("\t", s)));

		// "owner", the share permission, or null when the user has no access.
		static string Role(string user, string dir) => Owner(dir) == user ? "owner" : Shares(dir).FirstOrDefault(s => s[1] == user)?[2];

		static bool CanWrite(string user, string dir)
		{
			string role = Role(user, dir);
			return role != null && role != "readonly" && !File.Exists(Path.Combine(dir, "readonly"));
		}

		static string CheckedOutByOther(string user, string dir)
		{
			string f = Path.Combine(dir, "checkedout");
			string by = File.Exists(f) ? File.ReadAllText(f).Trim() : "";
			return by == "" || by == user ? null : by;
		}

		// The document with this id that the user may see; 1804 / 3401 otherwise.
		static string Doc(string id, string user)
		{
			string d = id != null && Regex.IsMatch(id, "^D[0-9]+$") ? AllDocs(data).FirstOrDefault(x => Path.GetFileName(x) == id) : null;
			if (d == null) throw new Err("1804");
			if (Role(user, d) == null) throw new Err("3401");
			return d;
		}

		// ---- HTTP ----

		static Dictionary<string, string> Pairs(string s, Func<string, string> decode)
		{
			var r = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
			foreach (var kv in s.Split('&').Where(x => x != ""))
			{
				int e = kv.IndexOf('=');
				if (e > 0) r[kv.Substring(0, e)] = decode(kv.Substring(e + 1));
			}
			return r;
		}

		static string Get(Dictionary<string, string> d, string k) => d.TryGetValue(k, out string v) ? v : null;

		static string User(Dictionary<string, string> query)
		{
			string t = Get(query, "ticket") ?? "", f = Path.Combine(data, ".tickets", t);
			if (!Regex.IsMatch(t, "^[0-9A-F]{32}$") || !File.Exists(f)) throw new Err("1401");
			return File.ReadAllText(f);
		}

		static void Send(HttpListenerResponse r, int status, string type, byte[] b)
		{
			r.StatusCode = status;
			r.ContentType = type;
			r.ContentLength64 = b.Length;
			r.OutputStream.Write(b, 0, b.Length);
			r.OutputStream.Close();
		}

		static void Handle(HttpListenerContext c)
		{
			var rq = c.Request;
			string raw = rq.RawUrl;
			int q = raw.IndexOf('?');
			string path = Uri.UnescapeDataString((q < 0 ? raw : raw.Substring(0, q)).TrimStart('/'));
			var query = Pairs(q < 0 ? "" : raw.Substring(q + 1), Uri.UnescapeDataString);
			byte[] body;
			using (var ms = new MemoryStream()) { rq.InputStream.CopyTo(ms); body = ms.ToArray(); }
			string lower = path.ToLowerInvariant();
			int status = 200;
			string type = "text/xml; charset=utf-8";
			object reply;
			try
			{
				reply = Route(lower, path.Split('/'), query, body, rq.ContentType, ref type);
			}
			catch (Err e)
			{
				reply = "<response><error><code>" + e.Code + "</code></error></response>";
				if (lower.EndsWith(".im")) { reply = "ERROR_CODE=" + e.Code; type = "text/plain; charset=utf-8"; }
				else if (!lower.StartsWith("api/private/xml/"))
					status = e.Code == "1401" ? 401 : e.Code == "1804" ? 404 : e.Code == "3401" || e.Code == "1904" ? 403 : 400;
			}
			Console.WriteLine(rq.HttpMethod + " " + path + " -> " + status + (reply is string s && s.StartsWith("<response><error") ? " " + s : ""));
			if (reply == null) { Send(c.Response, 404, "text/plain", Encoding.UTF8.GetBytes("Not found")); return; }
			Send(c.Response, status, type, reply as byte[] ?? Encoding.UTF8.GetBytes(reply.ToString()));
		}

		static string Xml(params object[] result) =>
			new XElement("response", new XElement("result", result)).ToString(SaveOptions.DisableFormatting);

		static object Route(string p, string[] seg, Dictionary<string, string> query, byte[] body, string ctype, ref string type)
		{
			string id = seg[seg.Length - 1];
			if (p == "login")
			{
				// R1: the only request whose body is URL-encoded.
				type = "text/plain; charset=utf-8";
				var form = Pairs(Encoding.UTF8.GetString(body), x => Uri.UnescapeDataString(x.Replace('+', ' ')));
				string user = Get(form, "LOGIN_ID") ?? "";
				if (!Users().TryGetValue(user, out string pw) || pw != Get(form, "PASSWORD"))
					return "RESULT=FALSE\nCAUSE=Username and Password do not match\n";
				string ticket = Guid.NewGuid().ToString("N").ToUpperInvariant();
				File.WriteAllText(Path.Combine(data, ".tickets", ticket), user);
				return "RESULT=TRUE\nTICKET=" + ticket + "\n";
			}
			if (p == "logout")
			{
				type = "text/plain; charset=utf-8";
				try { User(query); } catch (Err) { return "RESULT=FALSE\nCAUSE=Invalid ticket\n"; }
				File.Delete(Path.Combine(data, ".tickets", Get(query, "ticket")));
				return "RESULT=TRUE\n";
			}
			string me = User(query);
			var form2 = Pairs(Encoding.UTF8.GetString(body), x => x); // raw values, as the plugin sends them
			if (p == "api/private/xml/list/docsforfolder")
			{
				// R3
				string fid = Get(form2, "folderid");
				string root = FolderDir(me, fid);
				if (fid != null && fid != "folder" && !Directory.Exists(root)) throw new Err("2832");
				var docs = AllDocs(root).ToList();
				if (root == FolderDir(me, "folder")) docs.AddRange(AllDocs(data).Where(d => Owner(d) != me && Role(me, d) != null));
				return Xml(new XElement("documents", docs.OrderByDescending(d => Ms(Current(d))).Select(d => DocXml(d, me))));
			}
			if (p.StartsWith("api/private/xml/share/"))
			{
				// R4 (sheet) or R5 (writer), told apart by the document's service type.
				string d = Doc(id, me);
				var shares = Shares(d);
				string ro = string.Join(",", shares.Where(s => s[2] == "readonly").Select(s => s[1]));
				string rw = string.Join(",", shares.Where(s => s[2] != "readonly").Select(s => s[1]));
				if (Type(d) == "zw")
					return Xml(new XElement("sharedetail",
						new XElement("SharedUser", new XElement("sharedto", ro), new XElement("writepermission", "false")),
						new XElement("SharedUser", new XElement("sharedto", rw), new XElement("writepermission", "true"))));
				return Xml(new XElement("ReadOnly", new XElement("sharedUsers", ro)), new XElement("ReadWrite", new XElement("sharedUsers", rw)));
			}
			if (p == "api/private/json/list/shareddetails")
			{
				// R6
				type = "application/json";
				var shares = Shares(Doc(Get(query, "docId"), me));
				var result = new JObject();
				foreach (var perm in new[] { "ReadOnly", "ReadWrite", "coOwner" })
				{
					var to = shares.Where(s => s[2] == perm.ToLowerInvariant()).Select(s => s[1]).ToList();
					result[perm] = new JObject { ["sharedEmails"] = string.Join(",", to.Where(t => t.Contains('@'))), ["sharedUsers"] = string.Join(",", to.Where(t => !t.Contains('@'))) };
				}
				return new JObject { ["response"] = new JObject { ["result"] = result } }.ToString(Formatting.None);
			}
			if (p == "api/private/json/cancelsharing" || p.StartsWith("api/private/xml/cancelsharing/"))
			{
				// R7: docs (emailids, documentid in the body) or sheet/writer (id in the path, emailid in the body).
				bool json = p.StartsWith("api/private/json/");
				string d = Doc(json ? Get(form2, "documentid") : id, me);
				if (!json && Type(d) == "upload") throw new Err("1804"); // sheet and writer know only their own documents
				if (Owner(d) != me) throw new Err("1904");
				var emails = (Get(form2, json ? "emailids" : "emailid") ?? "").Split(',').Select(x => x.Trim()).ToList();
				var shares = Shares(d);
				if (shares.RemoveAll(s => emails.Contains(s[1])) == 0) throw new Err("1902");
				SaveShares(d, shares);
				if (json) { type = "application/json"; return "{\"response\":{\"result\":\"SHARING_CANCELLED\"}}"; }
				return Xml(new XElement("message", "Sharing cancelled"));
			}
			if (seg.Length == 5 && seg[3] == "download" || p.StartsWith("api/private/json/downloaddocument/"))
			{
				// R8 (sheet, xlsx|xls), R9 (writer, docx|doc), R10 (docs): the current version's bytes.
				type = "application/octet-stream";
				return File.ReadAllBytes(Current(Doc(id, me)));
			}
			if (p.StartsWith("api/private/json/shareddownloaddocument/"))
			{
				// R11: by the share id given in the listing as sharedDocId.
				type = "application/octet-stream";
				string d = AllDocs(data).FirstOrDefault(x => Shares(x).Any(s => s[0] == id && s[1] == me));
				if (d == null) throw new Err("1804");
				return File.ReadAllBytes(Current(d));
			}
			if (p.StartsWith("api/private/xml/version/"))
				return Xml(new XElement("versiondetails", Versions(Doc(id, me)).Select(v => new XElement("version", v)))); // R12
			if (p.StartsWith("api/private/xml/currentversion/"))
				return Xml(new XElement("currentversion", Versions(Doc(id, me))[0])); // R13
			if (p == "api/private/json/docversions" || p == "api/private/json/shareddocversions")
			{
				// R14: newest first.
				type = "application/json";
				var list = new JArray(Versions(Doc(Get(query, "docid"), me)).Select(v => new JObject { ["VERSION"] = v }));
				return new JObject { ["VERSION_INFO"] = list }.ToString(Formatting.None);
			}
			if (p.StartsWith("api/private/xml/documentpermission/"))
				return Xml(new XElement("WritePermission", CanWrite(me, Doc(id, me)) ? "true" : "false")); // R15
			if (p.StartsWith("api/private/xml/isbookshared/"))
			{
				// R16
				string d = Doc(id, me);
				return Xml(new XElement("isShared", Shares(d).Count > 0 ? "TRUE" : "FALSE"), new XElement("allowToWrite", CanWrite(me, d) ? "TRUE" : "FALSE"));
			}
			if (p == "api/private/xml/uploaddocument")
			{
				// R17
				byte[] content = Part(body, ctype, out string filename);
				if (content == null || filename == "") throw new Err("2821");
				string d = NewDoc(me, Get(query, "fid"), Path.GetFileName(filename.Replace('\\', '/')), "upload", content);
				return Xml(new XElement("docId", Path.GetFileName(d)), new XElement("documentName", Name(d)), new XElement("version", "1.0"));
			}
			if (p == "saveplugindoc.im" || p == "savepluginshareddoc.im")
			{
				// R18: text replies the plugin looks for as substrings.
				type = "text/plain; charset=utf-8";
				string d = Doc(Get(query, "docid"), me);
				if (p == "savepluginshareddoc.im" && Get(query, "authorid") != Hex(Owner(d))) throw new Err("2832");
				if (!CanWrite(me, d)) return "Your permission is changed to Read-Only";
				string by = CheckedOutByOther(me, d);
				if (by != null) return "DOCUMENT_CHECKEDOUT_BY " + by;
				byte[] content = Part(body, ctype, out _);
				if (content == null) throw new Err("2821");
				AddVersion(d, content);
				return "DOCUMENT_SAVED_SUCCESSFULLY";
			}
			if (p.StartsWith("api/private/xml/overwritebook/") || p.StartsWith("api/private/xml/savedocument/"))
			{
				// R19 (sheet, version must be the current one) and R20 (writer).
				string d = Doc(id, me);
				if (!CanWrite(me, d)) throw new Err("3401");
				if (CheckedOutByOther(me, d) != null) throw new Err("2854");
				bool sheet = p.StartsWith("api/private/xml/overwritebook/");
				if (sheet && Get(query, "version") != Versions(d)[0]) throw new Err("2855");
				byte[] content = Part(body, ctype, out _);
				if (content == null) throw new Err("2821");
				string v = AddVersion(d, content);
				if (sheet)
					return Xml(new XElement("workbookId", id), new XElement("lastModifiedTime", Ms(Current(d))), new XElement("updateLock", "false"), new XElement("version", v));
				return Xml(new XElement("documentId", id), new XElement("documentName", Name(d)), new XElement("documentVersion", v));
			}
			return null;
		}

		// One <document> of a listing (R3); documents shared to the user carry the author and share fields.
		static XElement DocXml(string d, string me)
		{
			var versions = Versions(d);
			var e = new XElement("document",
				new XElement("documentId", Path.GetFileName(d)),
				new XElement("documentName", Name(d)),
				new XElement("serviceType", Type(d)),
				new XElement("createdTimeInMilliSeconds", Ms(Path.Combine(d, versions[versions.Count - 1]))),
				new XElement("lastModifiedTimeInMilliSeconds", Ms(Path.Combine(d, versions[0]))));
			string owner = Owner(d);
			if (owner == me) e.Add(new XElement("folderId", FolderId(d)));
			else
			{
				var share = Shares(d).First(s => s[1] == me);
				e.Add(new XElement("authorId", owner), new XElement("authorName", owner), new XElement("sharedDocId", share[0]),
					new XElement("encryptedAuthorId", Hex(owner)), new XElement("permission", share[2]));
			}
			return e;
		}

		// The file bytes of the one part of a multipart body. Part headers are only searched for filename="...", so a
		// malformed line such as "Content-Type=xls;" does no harm.
		static byte[] Part(byte[] body, string ctype, out string filename)
		{
			filename = "";
			var m = Regex.Match(ctype ?? "", "boundary=\"?([^\";]+)");
			if (!m.Success) return null;
			string boundary = "--" + m.Groups[1].Value;
			int s = Find(body, Encoding.ASCII.GetBytes(boundary), 0);
			int h = s < 0 ? -1 : Find(body, Encoding.ASCII.GetBytes("\r\n\r\n"), s);
			int e = h < 0 ? -1 : Find(body, Encoding.ASCII.GetBytes("\r\n" + boundary), h + 4);
			if (e < 0) return null;
			var f = Regex.Match(Encoding.UTF8.GetString(body, s, h - s), "filename=\"([^\"]*)\"");
			if (f.Success) filename = f.Groups[1].Value;
			var r = new byte[e - h - 4];
			Array.Copy(body, h + 4, r, 0, r.Length);
			return r;
		}

		static int Find(byte[] a, byte[] b, int from)
		{
			for (int i = from; i <= a.Length - b.Length; i++)
			{
				int j = 0;
				while (j < b.Length && a[i + j] == b[j]) j++;
				if (j == b.Length) return i;
			}
			return -1;
		}
	}
}

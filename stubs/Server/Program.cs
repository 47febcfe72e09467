// Stand-in for the servers that the Translation add-in talks to: the sign-in server (discovery
// document and token endpoint), the add-in's web service (dictionary, requests, statistics) and
// the translation API, which translates word by word from glossary.txt. Everything is kept in
// memory. Usage: Server PORT [GLOSSARY]; it listens on http://127.0.0.1:PORT/ with
//   discovery address    http://127.0.0.1:PORT
//   web service address  http://127.0.0.1:PORT/api/
//   translation API      http://127.0.0.1:PORT/translate
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Web;

namespace Server;

public class Program
{
    private const long TotalAllowedChars = 500000;
    private static readonly char[] Punctuation = { '.', ',', '!', '?', ':', ';' };

    private readonly string _root;
    private readonly HttpListener _listener = new HttpListener();
    private readonly List<Dictionary<string, string>> _glossary;
    private readonly Dictionary<string, string> _accessTokens = new Dictionary<string, string>();
    private readonly Dictionary<string, string> _refreshTokens = new Dictionary<string, string>();
    private readonly Dictionary<string, long> _usedChars = new Dictionary<string, long>();
    private readonly List<JObject> _dictionary = new List<JObject>();

    /// <summary>The Authorization header of each translation API call, null where there was none.</summary>
    public readonly List<string> TranslateAuthorizations = new List<string>();

    public Program(int port, string glossaryPath)
    {
        _root = $"http://127.0.0.1:{port}";
        // Each line holds one word in several languages: EN=house;DE=Haus;FR=maison
        _glossary = File.ReadAllLines(glossaryPath)
            .Where(line => line.Contains("="))
            .Select(line => line.Split(';').Select(pair => pair.Split('='))
                .ToDictionary(pair => pair[0].Trim().ToUpperInvariant(), pair => pair[1].Trim()))
            .ToList();
        _listener.Prefixes.Add(_root + "/");
        _listener.Start();
    }

    public static void Main(string[] args)
    {
        string glossary = args.Length > 1 ? args[1] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "glossary.txt");
        new Program(int.Parse(args[0]), glossary).Run();
    }

    public void Run()
    {
        Console.WriteLine($"Listening on {_root}/");
        while (true)
        {
            HttpListenerContext context = _listener.GetContext();
            try
            {
                lock (this)
                {
                    Handle(context);
                }
            }
            catch (Exception e)
            {
                Console.Error.WriteLine(e);
                Reply(context, 500, new { error = e.Message });
            }
        }
    }

    private void Handle(HttpListenerContext context)
    {
        HttpListenerRequest request = context.Request;
        string path = request.Url.AbsolutePath.TrimEnd('/');
        string method = request.HttpMethod;
        string body = new StreamReader(request.InputStream, Encoding.UTF8).ReadToEnd();

        if (path == "/.well-known/openid-configuration")
        {
            Reply(context, 200, new { issuer = _root, token_endpoint = _root + "/connect/token", jwks_uri = _root + "/jwks" });
            return;
        }

        if (path == "/jwks")
        {
            // The key set is always empty, whereas an OpenID Connect provider publishes the keys
            // its tokens are signed with.
            Reply(context, 200, new { keys = new object[0] });
            return;
        }

        if (path == "/connect/token" && method == "POST")
        {
            Token(context, HttpUtility.ParseQueryString(body));
            return;
        }

        if (path == "/translate")
        {
            // This route checks no token: the Authorization header is only recorded, and the call
            // succeeds with or without it. A public translation API rejects calls that lack a
            // valid key.
            TranslateAuthorizations.Add(request.Headers["Authorization"]);
            Translate(context, request.QueryString);
            return;
        }

        string auth = request.Headers["Authorization"] ?? string.Empty;
        if (!path.StartsWith("/api/") || !auth.StartsWith("Bearer ") || !_accessTokens.TryGetValue(auth.Substring(7), out string user))
        {
            Reply(context, 401, new { error = "unauthorized" });
            return;
        }

        string[] parts = path.Substring(5).Split('/');
        switch (method + " " + parts[0] + (parts.Length > 1 ? "/" + (parts[0] == "TranslationDict" ? "{id}" : parts[1]) : string.Empty))
        {
            case "GET TranslationDict":
                Reply(context, 200, _dictionary);
                break;
            case "POST TranslationDict":
                JObject entry = JObject.Parse(body);
                entry["Id"] = Guid.NewGuid();
                entry["ModifiedBy"] = user;
                entry["Created"] = entry["Updated"] = DateTime.UtcNow;
                _dictionary.Add(entry);
                Reply(context, 200, entry);
                break;
            case "PUT TranslationDict/{id}":
            case "DELETE TranslationDict/{id}":
                int index = _dictionary.FindIndex(e => (string)e["Id"] == parts[1]);
                if (index < 0)
                {
                    Reply(context, 404, new { error = "not found" });
                }
                else if (method == "DELETE")
                {
                    _dictionary.RemoveAt(index);
                    Reply(context, 200, new { });
                }
                else
                {
                    JObject edited = JObject.Parse(body);
                    edited["Id"] = _dictionary[index]["Id"];
                    edited["ModifiedBy"] = user;
                    edited["Created"] = _dictionary[index]["Created"];
                    edited["Updated"] = DateTime.UtcNow;
                    _dictionary[index] = edited;
                    Reply(context, 200, edited);
                }

                break;
            case "POST TranslationRequest":
                JObject translated = JObject.Parse(body);
                _usedChars[user] = UsedChars(user) + (long)translated["CharsCount"];
                Reply(context, 200, new { Id = Guid.NewGuid(), PresentationName = (string)translated["PresentationName"], CharsTranslated = (long)translated["CharsCount"], UserId = user });
                break;
            case "GET TranslationRequest/userCharsStats":
                Reply(context, 200, new { UsedChars = UsedChars(user), TotalAllowedChars });
                break;
            default:
                Reply(context, 404, new { error = "not found" });
                break;
        }
    }

    private long UsedChars(string user) => _usedChars.TryGetValue(user, out long used) ? used : 0;

    /// <summary>Password and refresh-token grants: any non-empty user name and password sign in.</summary>
    private void Token(HttpListenerContext context, NameValueCollection form)
    {
        string user = null;
        if (form["grant_type"] == "password" && !string.IsNullOrEmpty(form["username"]) && !string.IsNullOrEmpty(form["password"]))
        {
            user = form["username"];
        }
        else if (form["grant_type"] == "refresh_token" && form["refresh_token"] != null && _refreshTokens.TryGetValue(form["refresh_token"], out user))
        {
            _refreshTokens.Remove(form["refresh_token"]);
        }

        if (user == null)
        {
            // Every failure answers invalid_grant, including a missing or unknown grant_type.
            // OAuth 2.0 servers answer unsupported_grant_type for a grant type they do not
            // support.
            Reply(context, 400, new { error = "invalid_grant" });
            return;
        }

        string access = Guid.NewGuid().ToString("N");
        string refresh = Guid.NewGuid().ToString("N");
        _accessTokens[access] = user;
        _refreshTokens[refresh] = user;
        // expires_in claims 3600 seconds, but nothing ever removes an access token from
        // _accessTokens. Issued tokens therefore stay valid until the process stops, where a real
        // token endpoint would refuse them after they expire.
        Reply(context, 200, new { access_token = access, refresh_token = refresh, token_type = "Bearer", expires_in = 3600 });
    }

    /// <summary>
    /// Translates word by word; unknown words and markers such as "@0" stay as they are. The
    /// detected language is the one with the most known words, else the given source language.
    /// </summary>
    private void Translate(HttpListenerContext context, NameValueCollection query)
    {
        string text = query["text"] ?? string.Empty;
        string target = (query["target_lang"] ?? string.Empty).ToUpperInvariant();
        string[] words = text.Split(' ');
        string detected = _glossary.SelectMany(g => g.Where(w => words.Any(word => Same(word, w.Value))).Select(w => w.Key))
            .GroupBy(language => language).OrderByDescending(g => g.Count()).Select(g => g.Key).FirstOrDefault()
            ?? query["source_lang"]?.ToUpperInvariant();
        string translated = string.Join(" ", words.Select(word =>
        {
            Dictionary<string, string> known = _glossary.FirstOrDefault(g => detected != null && g.TryGetValue(detected, out string w) && Same(word, w));
            if (known == null || !known.TryGetValue(target, out string result))
            {
                return word;
            }

            string end = word.Substring(word.TrimEnd(Punctuation).Length);
            return (char.IsUpper(word[0]) ? char.ToUpperInvariant(result[0]) + result.Substring(1) : result) + end;
        }));
        Reply(context, 200, new { translations = new[] { new { detected_source_language = detected, text = translated } } });
    }

    private static bool Same(string word, string known) =>
        string.Equals(word.TrimEnd(Punctuation), known, StringComparison.OrdinalIgnoreCase);

    private static void Reply(HttpListenerContext context, int status, object body)
    {
        byte[] bytes = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(body));
        context.Response.StatusCode = status;
        context.Response.ContentType = "application/json";
        context.Response.OutputStream.Write(bytes, 0, bytes.Length);
        context.Response.Close();
    }
}

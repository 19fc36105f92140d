// Stand-in for the sign-in of the Lantetix web API (see Program.cs). /api/token (grant_type
// password, with a user and password of webapi-data.json, or refresh_token) and
// /api/v1/directaccess (the terminal's sign-in: a user, the terminal token that the data gives
// that user, and a nonce used once) answer
// {"access_token", "token_type", "expires_in", "refresh_token"}. The access token is a JWT,
// header.payload.signature in base64url, signed with HMAC-SHA256 under a secret drawn when the
// server starts; its payload holds sub (the user), iat, nbf and exp (tokenSeconds later, or the
// server's second argument). A refresh token is a random string, good once, for refreshSeconds.
// Every other call must carry "Authorization: Bearer <access token>" that this server signed and
// that has not expired.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace LantetixWebApi
{
    internal class Tokens
    {
        private readonly DataSet data;
        private readonly byte[] secret = new byte[32];
        private readonly ConcurrentDictionary<string, KeyValuePair<User, DateTime>> refreshTokens = new ConcurrentDictionary<string, KeyValuePair<User, DateTime>>();
        private readonly ConcurrentDictionary<string, bool> nonces = new ConcurrentDictionary<string, bool>();

        public Tokens(DataSet data)
        {
            this.data = data;
            using (RandomNumberGenerator random = RandomNumberGenerator.Create())
            {
                random.GetBytes(secret);
            }
        }

        /// <summary>
        /// POST /api/token, a form: grant_type=password with username and password, or
        /// grant_type=refresh_token with refresh_token.
        /// </summary>
        public object Grant(Dictionary<string, string> form)
        {
            form.TryGetValue("grant_type", out string grant);
            if (grant == "password")
            {
                form.TryGetValue("username", out string name);
                form.TryGetValue("password", out string password);
                User user = data.Users.FirstOrDefault(u => u.Name == name && u.Password == password);
                return Issue(user ?? throw new ApiError(401, ApiError.SignInRefused, "Invalid username or password"));
            }
            if (grant == "refresh_token")
            {
                form.TryGetValue("refresh_token", out string token);
                if (token == null || !refreshTokens.TryRemove(token, out var owner) || owner.Value < DateTime.UtcNow)
                    throw new ApiError(401, ApiError.SessionTimeout, "Session timeout : the refresh token is unknown or expired");
                return Issue(owner.Key);
            }
            throw new ApiError(400, ApiError.SignInRefused, "Unsupported grant_type [" + grant + "]");
        }

        /// <summary>
        /// POST /api/v1/directaccess?tkn=&amp;usr=&amp;nonce=&amp;Random=, sent by the add-in with
        /// what the terminal gave it.
        /// </summary>
        public object DirectAccess(NameValueCollection query)
        {
            string name = query["usr"];
            string nonce = query["nonce"];
            User user = data.Users.FirstOrDefault(u => u.Name == name && u.TerminalToken != null && u.TerminalToken == query["tkn"]);
            if (user == null || string.IsNullOrEmpty(nonce) || !nonces.TryAdd(name + "\n" + nonce, true))
                throw new ApiError(401, ApiError.SignInRefused, "Direct access refused for [" + name + "]");
            return Issue(user);
        }

        /// <summary>
        /// The user of the request's bearer token.
        /// </summary>
        public User Check(string authorization)
        {
            string token = authorization != null && authorization.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase) ? authorization.Substring(7).Trim() : null;
            string[] parts = token?.Split('.');
            if (parts == null || parts.Length != 3 || Sign(parts[0] + "." + parts[1]) != parts[2])
                throw new ApiError(401, ApiError.SessionTimeout, "Session revoked : the token is missing or was not issued here");
            JObject payload = JObject.Parse(Encoding.UTF8.GetString(FromBase64Url(parts[1])));
            if ((long)payload["exp"] <= DateTimeOffset.UtcNow.ToUnixTimeSeconds())
                throw new ApiError(401, ApiError.SessionTimeout, "Session timeout : the token has expired");
            return data.Users.First(u => u.Name == (string)payload["sub"]);
        }

        private object Issue(User user)
        {
            long now = DateTimeOffset.UtcNow.ToUnixTimeSeconds();
            string header = ToBase64Url(Encoding.UTF8.GetBytes("{\"alg\":\"HS256\",\"typ\":\"JWT\"}"));
            var claims = new JObject { ["sub"] = user.Name, ["jti"] = Guid.NewGuid().ToString("N"), ["iat"] = now, ["nbf"] = now, ["exp"] = now + data.TokenSeconds };
            string payload = ToBase64Url(Encoding.UTF8.GetBytes(claims.ToString(Formatting.None)));

            byte[] bytes = new byte[32];
            using (RandomNumberGenerator random = RandomNumberGenerator.Create())
            {
                random.GetBytes(bytes);
            }
            string refresh = ToBase64Url(bytes);
            refreshTokens[refresh] = new KeyValuePair<User, DateTime>(user, DateTime.UtcNow.AddSeconds(data.RefreshSeconds));

            return new
            {
                access_token = header + "." + payload + "." + Sign(header + "." + payload),
                token_type = "bearer",
                expires_in = data.TokenSeconds,
                refresh_token = refresh
            };
        }

        private string Sign(string text)
        {
            using (HMACSHA256 hmac = new HMACSHA256(secret))
            {
                return ToBase64Url(hmac.ComputeHash(Encoding.ASCII.GetBytes(text)));
            }
        }

        private static string ToBase64Url(byte[] bytes)
        {
            return Convert.ToBase64String(bytes).TrimEnd('=').Replace('+', '-').Replace('/', '_');
        }

        private static byte[] FromBase64Url(string text)
        {
            string padded = text.Replace('-', '+').Replace('_', '/');
            return Convert.FromBase64String(padded + new string('=', (4 - padded.Length % 4) % 4));
        }
    }
}

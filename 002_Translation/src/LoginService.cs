using System;
using System.Net.Http;
using System.Threading.Tasks;
using System.Windows.Forms;
using Translation.Dialog;
using Translation.Models;

namespace Translation
{
    /// <summary>
    /// Signs the user in at the sign-in server and keeps the token for the web service calls.
    /// </summary>
    public sealed class LoginService
    {
        public static LoginService Instance { get; } = new LoginService();

        private readonly object _lock = new object();
        private string _discoveryUrl;
        private TokenData _token;

        private LoginService()
        {
        }

        /// <summary>Keeps the sign-in server's address and forgets any token.</summary>
        public void SetBaseUrl(string discoveryUrl)
        {
            lock (_lock)
            {
                _discoveryUrl = discoveryUrl;
                _token = null;
            }
        }

        /// <summary>
        /// The token while it is valid; else one got with the refresh token, or by asking the user to
        /// sign in. Null when the user cancels, gives no user name or the sign-in fails.
        /// </summary>
        public string AccessToken
        {
            get
            {
                lock (_lock)
                {
                    if (_token != null && _token.ValidUntil > DateTime.UtcNow)
                    {
                        return _token.AccessToken;
                    }

                    if (_token?.RefreshToken != null)
                    {
                        string refreshToken = _token.RefreshToken;
                        _token = RequestToken((client, endpoint) => client.RequestRefreshTokenAsync(new RefreshTokenRequest
                        {
                            Address = endpoint,
                            RefreshToken = refreshToken
                        }));
                        if (_token != null)
                        {
                            return _token.AccessToken;
                        }
                    }

                    using (LoginDialog dialog = new LoginDialog())
                    {
                        if (dialog.ShowDialog() != DialogResult.OK)
                        {
                            return null;
                        }

                        _token = string.IsNullOrEmpty(dialog.UserName) ? null : RequestToken((client, endpoint) => client.RequestPasswordTokenAsync(new PasswordTokenRequest
                        {
                            Address = endpoint,
                            UserName = dialog.UserName,
                            Password = dialog.Password
                        }));
                    }

                    return _token?.AccessToken;
                }
            }
        }

        /// <summary>Finds the token endpoint at the discovery address and asks it for a token.</summary>
        private TokenData RequestToken(Func<HttpClient, string, Task<TokenResponse>> request)
        {
            using (HttpClient client = new HttpClient())
            {
                DiscoveryDocumentResponse discovery = client.GetDiscoveryDocumentAsync(_discoveryUrl).GetAwaiter().GetResult();
                if (discovery.IsError)
                {
                    return null;
                }

                TokenResponse response = request(client, discovery.TokenEndpoint).GetAwaiter().GetResult();
                return response.IsError ? null : new TokenData(response.AccessToken, response.RefreshToken, response.ExpiresIn);
            }
        }
    }
}

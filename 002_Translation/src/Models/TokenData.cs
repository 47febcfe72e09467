/*
 * Holds an access/refresh token pair and turns the relative expiresIn seconds into an absolute UTC
 * expiry: 3600 gives a ValidUntil one hour after the constructor runs.
 */
using System;

namespace Translation.Models
{
    public class TokenData
    {
        public string AccessToken { get; set; }

        public string RefreshToken { get; set; }

        public DateTime ValidUntil { get; set; }

        public TokenData(string accessToken, string refreshToken, int expiresIn)
        {
            AccessToken = accessToken;
            RefreshToken = refreshToken;
            var createdTime = DateTime.UtcNow;
            var expiresTimeSpan = TimeSpan.FromSeconds(expiresIn);
            ValidUntil = createdTime.Add(expiresTimeSpan);
        }
    }
}

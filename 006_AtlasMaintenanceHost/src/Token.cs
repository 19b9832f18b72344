/*
 * Token reply read with Json.NET. It maps the snake_case fields access_token, token_type,
 * expires_in, refresh_token and error.
 */
using Newtonsoft.Json;

namespace AtlasMaintenanceHost
{
    public class Token
    {
        [JsonProperty("access_token")]
        public string AccessToken { get; set; }
        [JsonProperty("token_type")]
        public string TokenType { get; set; }
        [JsonProperty("expires_in")]
        public int ExpiresIn { get; set; }
        [JsonProperty("refresh_token")]
        public string RefreshToken { get; set; }
        [JsonProperty("error")]
        public string Error { get; set; }

    }
}

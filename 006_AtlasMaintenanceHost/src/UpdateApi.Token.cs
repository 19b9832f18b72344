using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Net.Http;

namespace AtlasMaintenanceHost
{
    partial class UpdateApi
    {
        /// <summary>
        /// The bearer token from the update server's token endpoint, logged in with
        /// AUTOUPDATE_USERNAME and AUTOUPDATE_PASSWORD. It is kept in oAuthToken until a failed
        /// call resets it. A refused login throws "Invalid user credentials", which the callers
        /// do not retry.
        /// </summary>
        private Token AuthenticationToken()
        {
            if (oAuthToken == null)
            {
                HttpClientHandler httpHandler = new HttpClientHandler();
                httpHandler.Proxy = GetProxy(serviceConfig);
                httpHandler.UseProxy = true;

                using (var client = new HttpClient(httpHandler))
                {
                    var login = new FormUrlEncodedContent(new Dictionary<string, string> {
                        { "grant_type", "password" }, { "username", serviceConfig.AutoUpdateUserName }, { "password", serviceConfig.AutoUpdatePassword } });
                    HttpResponseMessage response = client.PostAsync(new Uri(new Uri(serviceConfig.AutoUpdateURL), "token"), login).Result;
                    Token token = JsonConvert.DeserializeObject<Token>(response.Content.ReadAsStringAsync().Result);
                    if (!string.IsNullOrEmpty(token.Error))
                    {
                        throw new Exception("Invalid user credentials: " + token.Error);
                    }
                    response.EnsureSuccessStatusCode();
                    oAuthToken = token;
                }
            }
            return oAuthToken;
        }
    }
}

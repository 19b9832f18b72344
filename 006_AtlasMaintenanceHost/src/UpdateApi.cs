/*
 * Sends four JSON POST requests to an auto-update web API, each with a bearer token, to a path
 * under the configured AutoUpdateURL and through a proxy chosen by GetProxy. Every public method
 * builds a new handler and HttpClient for each attempt, blocks on the response and writes begin,
 * end and status lines to the trace log. A non-success status is passed to GetExceptionResponse,
 * which always throws, so bad statuses and transport errors reach the same catch block. That block
 * clears the shared oAuthToken field and rethrows credential errors at once. Other failures are
 * retried after a LoopWaitTime pause until the retry cap is reached.
 */
using NorteTor.Config;
using CyveLor;
using Newtonsoft.Json;
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Reflection;
using System.Text;

namespace AtlasMaintenanceHost
{
    partial class UpdateApi
    {
        /// <summary>
        /// Set once by the constructor; supplies the base URL, the proxy settings and the pause
        /// between retries.
        /// </summary>
        IServiceConfig serviceConfig;
        /// <summary>
        /// Directory of the running assembly, passed as the path argument to every trace log call.
        /// </summary>
        String applicationPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
        /// <summary>
        /// Shared by all calls on this instance and set to null in the catch block of each of the
        /// four calling methods.
        /// </summary>
        private Token oAuthToken;

        public UpdateApi(IServiceConfig serviceConfiguration)
        {
            serviceConfig = serviceConfiguration;
        }

        /// <summary>
        /// Three cases, tried in order: the system default proxy when DefaultProxy is set, else the
        /// configured address when ManualProxy is set, else no proxy at all. DefaultProxy wins if
        /// both flags are true.
        /// </summary>
        private WebProxy GetProxy(IServiceConfig serviceConfig)
        {
            WebProxy proxy = null;
            if (serviceConfig.DefaultProxy)
            {
                // The proxy is looked up for the update URL itself, so a system bypass rule for
                // that host leads to a direct connection.
                if (!WebRequest.DefaultWebProxy.IsBypassed(new Uri(serviceConfig.AutoUpdateURL)))
                {
                    proxy = new WebProxy(WebRequest.DefaultWebProxy.GetProxy(new Uri(serviceConfig.AutoUpdateURL)));
                }
                else
                {
                    // A WebProxy with no address bypasses every destination, so requests go direct
                    // even though the handler sets UseProxy to true.
                    proxy = new WebProxy();
                }
            }
            else if (serviceConfig.ManualProxy)
            {
                // The address is host and port joined by a colon, for example "proxy.local" and
                // "8080" give "proxy.local:8080". The true argument makes local addresses skip the
                // proxy.
                proxy = new WebProxy(serviceConfig.ProxyAddress + ":" + serviceConfig.ProxyPort, true);
                // Credentials are attached only when the user name has non-blank text. Otherwise
                // the proxy is contacted without credentials.
                if (serviceConfig.ProxyUserName.Trim() != string.Empty)
                {
                    proxy.Credentials = new NetworkCredential(serviceConfig.ProxyUserName, serviceConfig.ProxyPassword);
                }
            }
            else
            {
                proxy = new WebProxy();
            }
            return proxy;
        }

        /// <summary>
        /// Returns true when the server accepts the data and throws otherwise. A rejected status
        /// turns into an exception through GetExceptionResponse and is retried like a network
        /// error.
        /// </summary>
        public bool SendClientSystemInfoToServer(ClientSystemInfoData clientData)
        {
            bool success = false;

            int retryCount = 0;
            // The counter runs from 0 to 5, so this allows up to six attempts with five pauses
            // between them. The sixth failure is rethrown by the retryCount == 5 check.
            while (retryCount <= 5)
            {
                try
                {
                    // A new handler and client are built for each attempt, so proxy settings are
                    // read again on each retry. Disposing the client also disposes this handler.
                    HttpClientHandler httpHandler = new HttpClientHandler();
                    httpHandler.Proxy = GetProxy(serviceConfig);
                    httpHandler.UseProxy = true;

                    using (var client = new HttpClient(httpHandler))
                    {
                        // Relative paths resolve against this base URL. They are appended only if
                        // AutoUpdateURL ends with "/"; otherwise its last segment is replaced.
                        client.BaseAddress = new Uri(serviceConfig.AutoUpdateURL);
                        client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("bearer", AuthenticationToken().AccessToken);
                        client.DefaultRequestHeaders.Accept.Clear();
                        client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));

                        MaintenanceHelper.WriteMaintenanceTraceLogsToFile("<<Begin calling API: " + serviceConfig.AutoUpdateURL + "api/AutoUpdate/SendClientSystemInfo" + ">>", "19030202", applicationPath);
                        // .Result blocks the calling thread. A transport failure surfaces here as
                        // an AggregateException whose own message is generic.
                        HttpResponseMessage response = client.PostAsJsonAsync("api/AutoUpdate/SendClientSystemInfo", clientData).Result;
                        MaintenanceHelper.WriteMaintenanceTraceLogsToFile("<<End calling API: " + serviceConfig.AutoUpdateURL + "api/AutoUpdate/SendClientSystemInfo" + ">>", "19030203", applicationPath);

                        MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Response SuccessStatusCode : " + response.IsSuccessStatusCode, "19030204", applicationPath);
                        if (response.IsSuccessStatusCode)
                        {
                            MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Exit SendClientSystemInfoToServer", "19030205", applicationPath);
                            success = true;
                        }
                        else
                        {
                            // Always throws, with the server's error text as the message, so
                            // control jumps to the catch block below.
                            GetExceptionResponse(response);
                        }
                    }

                    // Reached with success true only, because the failure branch above throws.
                    return success;
                }
                catch (Exception ex)
                {
                    // Re new an oauthToken
                    oAuthToken = null;

                    // The check ignores case. It matches when the server's error text, carried
                    // through GetExceptionResponse, contains the phrase, and it ends the method
                    // without retrying.
                    if (ex.Message.ToLower().Contains("invalid user credentials"))
                    {
                        throw;
                    }

                    // Retries are used up: the last error is passed to the caller instead of being
                    // logged.
                    if (retryCount == 5)
                    {
                        throw;
                    }

                    MaintenanceHelper.WriteMaintenanceTraceLogsToFile(ex.Message + Utils.GetExceptionString(ex), "19020705", applicationPath);
                    retryCount++;
                    // The caller's thread sleeps here between attempts.
                    System.Threading.Thread.Sleep(serviceConfig.LoopWaitTime);
                }
            }
            return success;
        }

        /// <summary>
        /// Posts the client credentials and returns the schedule and framework prerequisite parsed
        /// from the JSON reply. It throws after its retries are used up or on a credential error.
        /// </summary>
        public AutoUpdateScheduleData GetUpdateScheduleAndPrerequisite(ClientAuthData clientAuthData)
        {
            AutoUpdateScheduleData autoUpdateScheduleData = new AutoUpdateScheduleData();

            int retryCount = 0;
            // Counts from 0 to 10: up to eleven attempts with ten LoopWaitTime pauses. With a
            // pause of 30000 ms, a server that is down for good holds the thread for at least five
            // minutes.
            while (retryCount <= 10)
            {
                try
                {
                    HttpClientHandler httpHandler = new HttpClientHandler();
                    httpHandler.Proxy = GetProxy(serviceConfig);
                    httpHandler.UseProxy = true;

                    using (var client = new HttpClient(httpHandler))
                    {
                        client.BaseAddress = new Uri(serviceConfig.AutoUpdateURL);
                        client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("bearer", AuthenticationToken().AccessToken);
                        client.DefaultRequestHeaders.Accept.Clear();
                        client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));

                        MaintenanceHelper.WriteMaintenanceTraceLogsToFile("<<Begin calling API: " + serviceConfig.AutoUpdateURL + "api/AutoUpdate/CheckUpdateSchedule" + ">>", "19030302", applicationPath);
                        HttpResponseMessage response = client.PostAsJsonAsync("api/AutoUpdate/CheckUpdateSchedule", clientAuthData).Result;
                        MaintenanceHelper.WriteMaintenanceTraceLogsToFile("<<End calling API: " + serviceConfig.AutoUpdateURL + "api/AutoUpdate/CheckUpdateSchedule" + ">>", "19030303", applicationPath);

                        MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Response SuccessStatusCode : " + response.IsSuccessStatusCode, "19030304", applicationPath);
                        if (response.IsSuccessStatusCode)
                        {
                            // The whole body is read as a string and mapped onto
                            // AutoUpdateScheduleData, which replaces the empty instance created
                            // above.
                            autoUpdateScheduleData = JsonConvert.DeserializeObject<AutoUpdateScheduleData>(response.Content.ReadAsStringAsync().Result);
                            MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Scheduled update time: " + autoUpdateScheduleData.ScheduledUpdateTime + "; Microsoft .NET Framework: " + autoUpdateScheduleData.FrameworkPrerequisite, "19030305", applicationPath);
                        }
                        else
                        {
                            // Throws, so a rejected request is retried and is never returned as
                            // the empty schedule object.
                            GetExceptionResponse(response);
                        }
                    }
                    return autoUpdateScheduleData;
                }
                catch (Exception ex)
                {
                    // Re new an oauthToken
                    oAuthToken = null;

                    if (ex.Message.ToLower().Contains("invalid user credentials"))
                    {
                        throw;
                    }

                    if (retryCount == 10)
                    {
                        throw;
                    }

                    MaintenanceHelper.WriteMaintenanceTraceLogsToFile(ex.Message + Utils.GetExceptionString(ex), "19030306", applicationPath);
                    retryCount++;
                    System.Threading.Thread.Sleep(serviceConfig.LoopWaitTime);
                }
            }

            return autoUpdateScheduleData;
        }

        /// <summary>
        /// Posts the update status data and returns true on a success status. Like the other calls,
        /// it retries up to eleven attempts and otherwise throws.
        /// </summary>
        public bool SendAutoUpdateStatusToServer(AutoUpdateStatusData updateData)
        {
            bool success = false;

            int retryCount = 0;
            // Same cap as the schedule and file calls: eleven attempts, against six for the client
            // information call.
            while (retryCount <= 10)
            {
                try
                {
                    HttpClientHandler httpHandler = new HttpClientHandler();
                    httpHandler.Proxy = GetProxy(serviceConfig);
                    httpHandler.UseProxy = true;

                    using (var client = new HttpClient(httpHandler))
                    {
                        client.BaseAddress = new Uri(serviceConfig.AutoUpdateURL);
                        client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("bearer", AuthenticationToken().AccessToken);
                        client.DefaultRequestHeaders.Accept.Clear();
                        client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));

                        MaintenanceHelper.WriteMaintenanceTraceLogsToFile("<<Begin calling API: " + serviceConfig.AutoUpdateURL + "api/AutoUpdate/SendAutoUpdateLogs" + ">>", "19030402", applicationPath);
                        HttpResponseMessage response = client.PostAsJsonAsync("api/AutoUpdate/SendAutoUpdateLogs", updateData).Result;
                        MaintenanceHelper.WriteMaintenanceTraceLogsToFile("<<End calling API: " + serviceConfig.AutoUpdateURL + "api/AutoUpdate/SendAutoUpdateLogs" + ">>", "19030403", applicationPath);

                        MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Response SuccessStatusCode : " + response.IsSuccessStatusCode, "19030404", applicationPath);
                        if (response.IsSuccessStatusCode)
                        {
                            MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Exit SendAutoUpdateStatusToServer", "19030405", applicationPath);
                            success = true;
                        }
                        else
                        {
                            GetExceptionResponse(response);
                        }
                    }
                    // Only true can be returned here, because the non-success branch throws.
                    return success;
                }
                catch (Exception ex)
                {
                    // Re new an oauthToken
                    oAuthToken = null;

                    if (ex.Message.ToLower().Contains("invalid user credentials"))
                    {
                        throw;
                    }

                    if (retryCount == 10)
                    {
                        throw;
                    }

                    MaintenanceHelper.WriteMaintenanceTraceLogsToFile(ex.Message + Utils.GetExceptionString(ex), "19030406", applicationPath);
                    retryCount++;
                    System.Threading.Thread.Sleep(serviceConfig.LoopWaitTime);
                }
            }
            return success;
        }

        /// <summary>
        /// Posts the client credentials and returns the update file data from the JSON reply,
        /// logging its file name and update type.
        /// </summary>
        public UpdatedFileData GetUpdateFileFromServer(ClientAuthData clientAuthData)
        {
            UpdatedFileData updatedFileData = new UpdatedFileData();

            int retryCount = 0;
            while (retryCount <= 10)
            {
                try
                {
                    HttpClientHandler httpHandler = new HttpClientHandler();
                    httpHandler.Proxy = GetProxy(serviceConfig);
                    httpHandler.UseProxy = true;

                    using (var client = new HttpClient(httpHandler))
                    {
                        client.BaseAddress = new Uri(serviceConfig.AutoUpdateURL);
                        client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("bearer", AuthenticationToken().AccessToken);
                        client.DefaultRequestHeaders.Accept.Clear();
                        client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));

                        MaintenanceHelper.WriteMaintenanceTraceLogsToFile("<<Begin calling API: " + serviceConfig.AutoUpdateURL + "api/AutoUpdate/GetUpdateFile" + ">>", "19030502", applicationPath);
                        HttpResponseMessage response = client.PostAsJsonAsync("api/AutoUpdate/GetUpdateFile", clientAuthData).Result;
                        MaintenanceHelper.WriteMaintenanceTraceLogsToFile("<<End calling API: " + serviceConfig.AutoUpdateURL + "api/AutoUpdate/GetUpdateFile" + ">>", "19030503", applicationPath);

                        MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Response SuccessStatusCode : " + response.IsSuccessStatusCode, "19030504", applicationPath);
                        if (response.IsSuccessStatusCode)
                        {
                            // Fields the JSON does not contain keep their default values. A body
                            // that deserializes to null makes the logging line below throw, and
                            // that attempt is retried.
                            updatedFileData = JsonConvert.DeserializeObject<UpdatedFileData>(response.Content.ReadAsStringAsync().Result);
                            MaintenanceHelper.WriteMaintenanceTraceLogsToFile("Update file name : " + updatedFileData.updateFileName + ";" + "Update type : " + updatedFileData.updateType, "19030505", applicationPath);
                        }
                        else
                        {
                            GetExceptionResponse(response);
                        }
                    }
                    return updatedFileData;
                }
                catch (Exception ex)
                {
                    // Re new an oauthToken
                    oAuthToken = null;

                    if (ex.Message.ToLower().Contains("invalid user credentials"))
                    {
                        throw;
                    }

                    if (retryCount == 10)
                    {
                        throw;
                    }

                    MaintenanceHelper.WriteMaintenanceTraceLogsToFile(ex.Message + Utils.GetExceptionString(ex), "19030506", applicationPath);
                    retryCount++;
                    System.Threading.Thread.Sleep(serviceConfig.LoopWaitTime);
                }
            }
            return updatedFileData;
        }

        /// <summary>
        /// Turns an error response into a thrown Exception. It prefers a structured message built
        /// from the JSON error fields and falls back to the raw body text.
        /// </summary>
        private void GetExceptionResponse(HttpResponseMessage response)
        {
            var result = response.Content.ReadAsStringAsync();
            StringBuilder errorMessage = new StringBuilder();
            try
            {
                // An empty body deserializes to null, so reading Message throws and the catch
                // block falls back to the raw text.
                ApiException responseFromServer = JsonConvert.DeserializeObject<ApiException>(result.Result);

                // Without a non-blank Message, the structured form is dropped completely, even if
                // the other fields are present.
                if (!string.IsNullOrWhiteSpace(responseFromServer.Message))
                {
                    errorMessage.Append(responseFromServer.Message);
                }
                else
                {
                    // Only forces the jump to the fallback below; this exception never leaves the
                    // method.
                    throw new Exception();
                }

                // Each extra field that has text goes on its own line. For example, Message
                // "Failed" with ExceptionType "X" and no other fields gives "Failed\nX".
                if (!string.IsNullOrWhiteSpace(responseFromServer.ExceptionType))
                {
                    errorMessage.Append("\n" + responseFromServer.ExceptionType);
                }

                if (!string.IsNullOrWhiteSpace(responseFromServer.ExceptionMessage))
                {
                    errorMessage.Append("\n" + responseFromServer.ExceptionMessage);
                }

                if (!string.IsNullOrWhiteSpace(responseFromServer.StackTrace))
                {
                    errorMessage.Append("\n" + responseFromServer.StackTrace);
                }
            }
            catch
            {
                // Replaces any partly built text with the whole response body, unchanged.
                errorMessage = new StringBuilder(result.Result);
            }

            // Runs on every path, so callers never see this method return normally.
            throw new Exception(errorMessage.ToString());
        }
    }
}

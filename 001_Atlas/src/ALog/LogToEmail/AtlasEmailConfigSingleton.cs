/*
 * Loads the exception e-mail settings from the appSettings section of an XML config file chosen by
 * process name, and exposes them through read-only properties. GetInstance calls GetEmailConfigs,
 * which writes each recognised key into a static field. Only after that returns does GetInstance
 * create the single instance, so a non-null instance means one load finished without an exception.
 * A process name that matches neither branch reads no file but still succeeds, leaving the
 * defaults: empty strings, a null recipient list, false flags and port 0.
 */
using System;
using System.Linq;
using System.Xml;
using ALog.Common;

namespace ALog.LogToEmail
{
    class AtlasEmailConfigSingleton
    {
        private static AtlasEmailConfigSingleton instance;

        private static string EXCEPTION_EMAIL_FROM = string.Empty;
        private static string EXCEPTION_EMAIL_SERVER = string.Empty;
        /// <summary>
        /// Null until the recipient key is read, so EmailToList returns null when the file lacks
        /// that key or when no file was read.
        /// </summary>
        private static string[] EXCEPTION_EMAIL_TO_LIST = null;
        private static bool EXCEPTION_EMAIL_ENABLE_SSL = false;
        private static bool EXCEPTION_EMAIL_ENABLE_SMTP_AUTHENTICATION = false;
        private static int EXCEPTION_EMAIL_SERVER_PORT = 0;
        /// <summary>
        /// Holds the decrypted value, or an empty string when the stored value is blank or the key
        /// is absent.
        /// </summary>
        private static string EXCEPTION_EMAIL_PASSWORD = string.Empty;

        public string EmailFrom
        {
            get
            {
                return EXCEPTION_EMAIL_FROM;
            }
        }

        public string EmailServer
        {
            get
            {
                return EXCEPTION_EMAIL_SERVER;
            }
        }

        public string[] EmailToList
        {
            get
            {
                return EXCEPTION_EMAIL_TO_LIST;
            }
        }

        public bool EnableSsl
        {
            get
            {
                return EXCEPTION_EMAIL_ENABLE_SSL;
            }
        }

        public bool EnableSmtpAuthentication
        {
            get
            {
                return EXCEPTION_EMAIL_ENABLE_SMTP_AUTHENTICATION;
            }
        }

        public int EmailServerPort
        {
            get
            {
                return EXCEPTION_EMAIL_SERVER_PORT;
            }
        }

        public string EmailPassword
        {
            get
            {
                return EXCEPTION_EMAIL_PASSWORD;
            }
        }

        private AtlasEmailConfigSingleton() { }

        /// <summary>
        /// Config is read until a call loads it without an error, so the processName passed then
        /// decides which file is used. Names passed later are ignored.
        /// </summary>
        public static AtlasEmailConfigSingleton GetInstance(string processName)
        {
            if (instance == null)
            {
                try
                {
                    GetEmailConfigs(processName);
                    // Created after the load so that a throwing GetEmailConfigs leaves instance
                    // null, and the next call reads the config again.
                    instance = new AtlasEmailConfigSingleton();
                }
                catch
                {
                    throw;
                }
            }

            return instance;
        }

        private static void GetEmailConfigs(string processName)
        {
            XmlDocument doc = null;
            string qPath = null;
            try
            {
                // Server.MapPath("~/...") resolves against the application's root folder; this
                // branch works only while HttpContext.Current is set.
                if (processName == "AtlasConnectServer")
                {
                    //Read from web.config
                    doc = new XmlDocument();
                    doc.Load(System.Web.HttpContext.Current.Server.MapPath("~/Web.config"));
                }
                else if (processName.StartsWith("AtlasConnect") || processName.StartsWith("AtlasCompressService") || processName.StartsWith("ACUpdateService"))
                {
                    //Read from AtlasConnectService.exe.config
                    System.Reflection.Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
                    // Takes everything before the last backslash of the assembly's path, so
                    // dir\sub\lib.dll gives dir\sub, the folder where the config file is expected.
                    qPath = assembly.Location.Substring(0, assembly.Location.LastIndexOf("\\"));
                    assembly = null;
                    doc = new XmlDocument();
                    // A missing or malformed file makes Load throw, and the exception propagates
                    // out of GetInstance.
                    doc.Load(qPath + "\\AtlasConnectService.exe.config");
                }

                if (doc != null)
                {
                    // Only the first appSettings element is read; a document without one makes the
                    // indexer return null, and ChildNodes then throws NullReferenceException.
                    foreach (XmlNode node in doc.GetElementsByTagName("appSettings")[0].ChildNodes)
                    {
                        // Skips comments and text nodes. The element name is compared in lower
                        // case, but the key and value attributes must be spelled exactly, or
                        // reading .Value throws.
                        if (node.NodeType == XmlNodeType.Element && node.LocalName.ToLower() == "add")
                        {
                            string attribName = node.Attributes["key"].Value;
                            // Keys match case-sensitively, unknown keys are ignored, and a key
                            // listed twice keeps the later value.
                            switch (attribName)
                            {
                                case "EXCEPTION_EMAIL_FROM":
                                    EXCEPTION_EMAIL_FROM = node.Attributes["value"].Value;
                                    break;
                                case "EXCEPTION_EMAIL_SERVER":
                                    EXCEPTION_EMAIL_SERVER = node.Attributes["value"].Value;
                                    break;
                                case "EXCEPTION_EMAIL_TO_LIST":
                                    // Splits on commas without trimming: a,b gives two entries,
                                    // while a, b gives a second entry that starts with a space.
                                    EXCEPTION_EMAIL_TO_LIST = node.Attributes["value"].Value.Split(Convert.ToChar(","));
                                    break;
                                case "EXCEPTION_EMAIL_ENABLE_SSL":
                                    // Convert.ToBoolean accepts true or false in any letter case;
                                    // any other text throws FormatException and aborts the load.
                                    EXCEPTION_EMAIL_ENABLE_SSL = Convert.ToBoolean(node.Attributes["value"].Value);
                                    break;
                                case "EXCEPTION_EMAIL_ENABLE_SMTP_AUTHENTICATION":
                                    EXCEPTION_EMAIL_ENABLE_SMTP_AUTHENTICATION = Convert.ToBoolean(node.Attributes["value"].Value);
                                    break;
                                case "EXCEPTION_EMAIL_SERVER_PORT":
                                    // A blank or whitespace-only port means 0; anything else must
                                    // be an integer, or Convert.ToInt32 throws FormatException.
                                    if (node.Attributes["value"].Value.Trim() == string.Empty)
                                    {
                                        EXCEPTION_EMAIL_SERVER_PORT = 0;
                                    }
                                    else
                                    {
                                        EXCEPTION_EMAIL_SERVER_PORT = Convert.ToInt32(node.Attributes["value"].Value);
                                    }
                                    break;
                                case "EXCEPTION_EMAIL_PASSWORD":
                                    if (node.Attributes["value"].Value.Trim() == string.Empty)
                                    {
                                        EXCEPTION_EMAIL_PASSWORD = "";
                                    }
                                    else
                                    {
                                        // A non-blank value is treated as ciphertext and replaced
                                        // by whatever TripleDes.Decrypt returns.
                                        ALog.Common.Security.TripleDes tDes = new ALog.Common.Security.TripleDes();
                                        EXCEPTION_EMAIL_PASSWORD = tDes.Decrypt(node.Attributes["value"].Value);
                                    }
                                    break;
                            }
                        }
                    }
                }
            }
            catch
            {
                throw;
            }
            finally
            {
                doc = null;
                qPath = null;
            }
        }
    }
}

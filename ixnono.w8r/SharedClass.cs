using System;
using Windows.Networking.Connectivity;
using Windows.UI.Notifications;
using System.Runtime.InteropServices.WindowsRuntime;
using Windows.Data.Xml.Dom;

namespace ixnono.w8r
{
    /// <summary>
    /// Static helpers that call WinRT from desktop code and fall back to fixed answers on systems
    /// without it.
    /// </summary>
    public class SharedClass
    {
        public SharedClass() { }

        //check system support
        public static bool isMeteredInternetConnections()
        {
            // Versions below 6.2 have no WinRT network API, so "not metered" is reported without
            // touching it.
            if (Environment.OSVersion.Version.Major < 6)
                return false;
            else if (Environment.OSVersion.Version.Major == 6 & Environment.OSVersion.Version.Minor < 2)//if is WinVista or Win7
                return false;

            // A FileNotFoundException is caught when the WinRT assembly cannot be loaded, again
            // giving "not metered".
            try
            {
                return isMeteredInternetConnections_internal();
            }
            catch (System.IO.FileNotFoundException) { return false; }
        }

        /// <summary>
        /// Kept separate so WinRT types load only once the version check has passed and the try
        /// block is active.
        /// </summary>
        protected static bool isMeteredInternetConnections_internal()
        {
            ConnectionProfile cp = NetworkInformation.GetInternetConnectionProfile();
            // No internet profile or no cost data counts as not metered; every cost type other
            // than Unrestricted counts as metered.
            if (cp == null)
            {
                return false;
            }
            ConnectionCost cost = cp.GetConnectionCost();
            if (cost == null)
            {
                return false;
            }
            if (cost.NetworkCostType == NetworkCostType.Unrestricted)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Checks if the internet is connected using WinRT
        /// </summary>
        /// <returns>Returns a boolean of true if the internet is connected and false if it is not.</returns>
        public static bool isInternetConnected()
        {
            // Below 6.2 the check cannot run, so true is returned; callers get an optimistic
            // answer, not a measured one.
            if (Environment.OSVersion.Version.Major < 6)
                return true;
            else if (Environment.OSVersion.Version.Major == 6 & Environment.OSVersion.Version.Minor < 2)//if is WinVista or Win7
                return true;

            try
            {
                return isInternetConnected_internal();
            }
            catch (System.IO.FileNotFoundException) { return true; }
        }

        /// <summary>
        /// Only full InternetAccess counts as connected; local-only or constrained access gives
        /// false.
        /// </summary>
        protected static bool isInternetConnected_internal()
        {
            ConnectionProfile Profile = NetworkInformation.GetInternetConnectionProfile();

            if (Profile == null)
            {
                return false;
            }
            else if (Profile.GetNetworkConnectivityLevel() == NetworkConnectivityLevel.InternetAccess)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Show a Toast for Windows 8. Only work like "Message Box".
        /// </summary>
        /// <param name="Title">A String that control the toast's title</param>
        /// <param name="Body">A String that control the toast's body</param>
        public static void ShowToast(string AppID, string Title, string Body)
        {
            // Load failures of the WinRT types are swallowed, so on unsupported systems nothing is
            // shown and no error surfaces.
            try { ShowToast_internal(AppID, Title, Body, false, "", false, false); }
            catch (System.IO.FileNotFoundException) { return; }
            catch (System.TypeLoadException) { return; }
        }

        /// <summary>
        /// Show a Toast for Windows 8. Only work like "Message Box".
        /// </summary>
        /// <param name="Title">A String that control the toast's title</param>
        /// <param name="Body">A String that control the toast's body</param>
        /// <param name="Slient">True - Not to play sound; False - To play sound</param>
        /// <param name="LongShow">True - to show toast for 25s ; False - to show toast for 7s</param>
        /// <param name="LoopSnd">True - to loop the audio source; False - to play the audio source once</param>
        /// <param name="AudioSrc">Audio file's 'AbsoluteUri'</param>
        /// <remarks>LongShow will be True if LoopSnd is True</remarks>
        public static void ShowToast(string AppID, string Title, string Body, bool Slient, string AudioSrc, bool LoopSnd = false, bool LongShow = false)
        {
            try { ShowToast_internal(AppID, Title, Body, Slient, AudioSrc, LoopSnd, LongShow); }
            catch (System.IO.FileNotFoundException) { return; }
            catch (System.TypeLoadException) { return; }
        }

        /// <summary>
        /// Builds a two-line text toast, adds an audio element and shows it at once; nothing is
        /// kept for hide or events.
        /// </summary>
        protected static void ShowToast_internal(string AppID, string Title, string Body, bool Slient, string AudioSrc, bool LoopSnd, bool LongShow)
        {
            XmlDocument toastXML = ToastNotificationManager.GetTemplateContent(ToastTemplateType.ToastText02);
            XmlNodeList toastNodeList = toastXML.GetElementsByTagName("text");
            XmlElement toastAudio = toastXML.CreateElement("audio");
            ToastNotification toast;
            // ToastText02 has two text nodes: index 0 takes the title, index 1 the body.
            toastNodeList.Item(0).AppendChild(toastXML.CreateTextNode(Title));
            toastNodeList.Item(1).AppendChild(toastXML.CreateTextNode(Body));
            // Booleans are lowercased because the toast schema expects "true" or "false".
            toastAudio.SetAttribute("silent", Slient.ToString().ToLower());
            // An empty AudioSrc leaves src out so the default sound applies; a null AudioSrc
            // throws here.
            if (!AudioSrc.Equals(""))
            {
                toastAudio.SetAttribute("src", AudioSrc);//ms-winsoundevent:Notification.Default
            }
            toastAudio.SetAttribute("loop", LoopSnd.ToString().ToLower());
            // A looping sound needs the long duration, so either flag sets it.
            if (LoopSnd | LongShow)
            {
                ((XmlElement)toastXML.SelectSingleNode("/toast")).SetAttribute("duration", "long");
            }
            // The audio element is appended only after all its attributes are set.
            toastXML.SelectSingleNode("/toast").AppendChild(toastAudio);
            toast = new ToastNotification(toastXML);
            ToastNotificationManager.CreateToastNotifier(AppID).Show(toast);
        }
    }
}

/*
 * Builds a Windows toast notification either from a title, body and audio options or from
 * caller-supplied XML. It hands the notification to a Win8Toast_XML, which owns it, and re-raises
 * that object's Activated, Dismissed and Failed events with this Win8Toast as sender. The
 * constructors do all the building, while Show and Hide only forward to the Win8Toast_XML and do
 * nothing when construction failed. A static switch decides whether a failure to load the
 * notification types becomes a PlatformNotSupportedException or is swallowed, which leaves the
 * instance inert.
 */
using System;
using Windows.Data.Xml.Dom;
using Windows.UI.Notifications;
using Windows.Foundation;
using System.Runtime.InteropServices.WindowsRuntime;

namespace ixnono.w8r
{
    public class Win8Toast
    {
        /// <summary>
        /// Null when a constructor swallowed a load failure; every member that reads it checks for
        /// null first.
        /// </summary>
        protected Win8Toast_XML toastXMLClass;


        //events
        private EventHandler<EventArgs> ActivatedEvent;
        /// <summary>
        /// Backing delegates for the public events further down; their accessors lock the instance
        /// while changing them.
        /// </summary>
        private EventHandler<ToastDismissedEventArgs> DismissedEvent;
        private EventHandler<ToastFailedEventArgs> FailedEvent;

        ///<summary>
        ///Raise an exception when OS or Framework doesn't Support all functions.
        ///</summary>
        private static bool m_isThrowExceptionIfNotSupportdPlatform = false;
        /// <summary>
        /// Static, so it applies to every Win8Toast. It is read only when a constructor catches an
        /// exception, so changing it later does not affect instances already built.
        /// </summary>
        public static bool isThrowExceptionIfNotSupportdPlatform
        {
            get
            {
                return m_isThrowExceptionIfNotSupportdPlatform;
            }
            set
            {
                m_isThrowExceptionIfNotSupportdPlatform = value;
            }
        }

        /// <summary>
        /// Shorthand for the full constructor with sound on, no custom audio source, a single play
        /// and the short duration.
        /// </summary>
        public Win8Toast(string AppID, string Title, string Body)
        {
            try
            {
                ToastInit_internal(AppID, Title, Body, false, "", false, false);
            }
            catch (System.IO.FileNotFoundException ex)
            {
                // When the switch is set, the caught exception becomes the inner exception of
                // PlatformNotSupportedException; otherwise construction ends quietly with
                // toastXMLClass left null.
                if (m_isThrowExceptionIfNotSupportdPlatform)
                    throw new PlatformNotSupportedException(null, ex);
                else
                    return;
            }
            catch (System.TypeLoadException ex2)
            {
                if (m_isThrowExceptionIfNotSupportdPlatform)
                    throw new PlatformNotSupportedException(null, ex2);
                else
                    return;
            }
        }

        public Win8Toast(string AppID, string Title, string Body, bool Slient, string AudioSrc, bool LoopSnd = false, bool LongShow = false)
        {
            try
            {
                ToastInit_internal(AppID, Title, Body, Slient, AudioSrc, LoopSnd, LongShow);
            }
            catch (System.IO.FileNotFoundException ex)
            {
                if (m_isThrowExceptionIfNotSupportdPlatform)
                    throw new PlatformNotSupportedException(null, ex);
                else
                    return;
            }
            catch (System.TypeLoadException ex2)
            {
                if (m_isThrowExceptionIfNotSupportdPlatform)
                    throw new PlatformNotSupportedException(null, ex2);
                else
                    return;
            }
        }

        public Win8Toast(string AppID, string XML)
        {
            try
            {
                ToastInit_internal(AppID, XML);
            }
            catch (System.IO.FileNotFoundException ex)
            {
                if (m_isThrowExceptionIfNotSupportdPlatform)
                    throw new PlatformNotSupportedException(null, ex);
                else
                    return;
            }
            catch (System.TypeLoadException ex2)
            {
                if (m_isThrowExceptionIfNotSupportdPlatform)
                    throw new PlatformNotSupportedException(null, ex2);
                else
                    return;
            }
        }

        protected void ToastInit_internal(string AppID, string XML)
        {
            XmlDocument toastXML = new XmlDocument();

            // LoadXml throws on malformed XML, and that exception is not one of the two the
            // constructor catches, so it propagates to the caller.
            toastXML.LoadXml(XML);

            // Creating Win8Toast_XML also creates the notifier for AppID, so the toast is ready
            // for Show once this returns.
            toastXMLClass = new Win8Toast_XML(toastXML, AppID);

            // Subscribing after toastXMLClass is assigned routes its events through the handlers
            // below, so subscribers see this Win8Toast as sender.
            toastXMLClass.Activated += internalActived;
            toastXMLClass.Dismissed += internalDismissed;
            toastXMLClass.Failed += internalFailed;
        }

        protected void ToastInit_internal(string AppID, string Title, string Body, bool Slient, string AudioSrc, bool LoopSnd, bool LongShow)
        {
            // ToastText02 supplies two text elements; the first gets Title and the second gets
            // Body.
            XmlDocument toastXML = ToastNotificationManager.GetTemplateContent(ToastTemplateType.ToastText02);
            XmlNodeList toastNodeList = toastXML.GetElementsByTagName("text");
            XmlElement toastAudio = toastXML.CreateElement("audio");
            toastNodeList.Item(0).AppendChild(toastXML.CreateTextNode(Title));
            toastNodeList.Item(1).AppendChild(toastXML.CreateTextNode(Body));
            // bool.ToString gives "True" or "False", so lowering it yields the "true"/"false" text
            // the attribute takes.
            toastAudio.SetAttribute("silent", Slient.ToString().ToLower());
            // AudioSrc must not be null, because Equals is called on it. An empty string leaves
            // src off the audio element.
            if (!AudioSrc.Equals(""))
            {
                toastAudio.SetAttribute("src", AudioSrc);//ms-winsoundevent:Notification.Default
            }
            toastAudio.SetAttribute("loop", LoopSnd.ToString().ToLower());
            // Either flag sets duration="long" on the root toast element, so LoopSnd=true with
            // LongShow=false still gives a long toast.
            if (LoopSnd | LongShow)
            {
                ((XmlElement)toastXML.SelectSingleNode("/toast")).SetAttribute("duration", "long");
            }
            // The audio element is attached only after all its attributes are set, and it becomes
            // the last child of the root.
            toastXML.SelectSingleNode("/toast").AppendChild(toastAudio);

            toastXMLClass = new Win8Toast_XML(toastXML, AppID);

            toastXMLClass.Activated += internalActived;
            toastXMLClass.Dismissed += internalDismissed;
            toastXMLClass.Failed += internalFailed;
        }

        /// <summary>
        /// Does nothing if construction failed. Repeated calls pass the same notification object to
        /// the notifier again.
        /// </summary>
        public void Show()
        {
            if (toastXMLClass != null)
            {
                toastXMLClass.Show();
            }
        }

        public void Hide()
        {
            if (toastXMLClass != null)
            {
                toastXMLClass.Hide();
            }
        }

        /// <summary>
        /// The delegate is copied to a local first, so a handler removed on another thread between
        /// the null check and the call cannot cause a null invocation. The incoming sender is
        /// replaced by this Win8Toast.
        /// </summary>
        protected void internalActived(object sender, EventArgs e)
        {
            EventHandler<System.EventArgs> handler = ActivatedEvent;
            if (handler != null)
            {
                handler(this, e);
            }
        }
        protected void internalDismissed(object sender, ToastDismissedEventArgs e)
        {
            EventHandler<ToastDismissedEventArgs> handler = DismissedEvent;
            if (handler != null)
            {
                handler(this, e);
            }
        }
        protected void internalFailed(object sender, ToastFailedEventArgs e)
        {
            EventHandler<ToastFailedEventArgs> handler = FailedEvent;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        public event EventHandler<System.EventArgs> Activated
        {
            // MethodImplOptions.Synchronized on an instance accessor locks this object, so
            // concurrent subscribes and unsubscribes do not lose updates.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                ActivatedEvent += value;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                ActivatedEvent -= value;
            }
        }
        public event EventHandler<ToastDismissedEventArgs> Dismissed
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                DismissedEvent += value;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                DismissedEvent -= value;
            }
        }
        public event EventHandler<ToastFailedEventArgs> Failed
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                FailedEvent += value;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                FailedEvent -= value;
            }
        }

        /// <summary>
        /// Serializes the current XML of the notification held by Win8Toast_XML, or returns null
        /// when construction failed.
        /// </summary>
        public string toastXML
        {
            get
            {
                if (toastXMLClass != null)
                {
                    return toastXMLClass.toastContent.GetXml();
                }
                else
                    return null;
            }
        }

        /// <summary>
        /// Free slot for caller data; nothing in this class reads it.
        /// </summary>
        protected object m_Tag;
        public object Tag
        {
            get
            {
                return m_Tag;
            }
            set
            {
                m_Tag = value;
            }
        }
    }
}

/*
 * Owns one ToastNotification and the ToastNotifier created for an application ID, and shows or
 * hides that notification through the notifier. It turns the Windows Runtime toast events into
 * .NET events that use this library's own argument types. Runtime events arrive at the internal
 * handlers, which read the current subscriber delegate and raise the matching public event with
 * this object as sender. Dismissal reasons are mapped onto the local ToastDismissalReason enum,
 * and failures carry the runtime's error exception.
 */
using System;
using Windows.Data.Xml.Dom;
using Windows.UI.Notifications;
using Windows.Foundation;
using System.Runtime.InteropServices.WindowsRuntime;

namespace ixnono.w8r
{
    public class Win8Toast_XML
    {
        /// <summary>
        /// Returns the document held by the notification, which is what Win8Toast.toastXML
        /// serializes.
        /// </summary>
        public XmlDocument toastContent
        {
            get
            {
                return toast.Content;
            }
        }

        protected ToastNotification toast;
        protected ToastNotifier manager;


        //events
        private EventHandler<EventArgs> ActivatedEvent;
        private EventHandler<ToastDismissedEventArgs> DismissedEvent;
        private EventHandler<ToastFailedEventArgs> FailedEvent;

        /// <summary>
        /// Subscribes to the runtime events for the lifetime of this object; AppId selects which
        /// notifier Show and Hide use.
        /// </summary>
        public Win8Toast_XML(XmlDocument toastXML, string AppId)
        {
            toast = new ToastNotification(toastXML);
            toast.Activated += internalActived;
            toast.Dismissed += internalDismissed;
            toast.Failed += internalFailed;
            manager = ToastNotificationManager.CreateToastNotifier(AppId);
        }

        /// <summary>
        /// Same locking pattern as Win8Toast: the Synchronized accessors lock this instance while
        /// the delegate is combined or removed.
        /// </summary>
        public event EventHandler<EventArgs> Activated
        {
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
        /// The runtime's activation argument is dropped, and subscribers always receive
        /// EventArgs.Empty.
        /// </summary>
        protected void internalActived(ToastNotification sender, object e)
        {
            EventHandler<EventArgs> handler = ActivatedEvent;
            if (handler != null)
            {
                handler(this, System.EventArgs.Empty);
            }
        }
        /// <summary>
        /// Only the three listed reasons raise Dismissed; any other runtime reason reaches no case
        /// and is ignored. Each case builds new local event args, so a runtime TimedOut, for
        /// example, becomes ToastDismissalReason.TimedOut (1).
        /// </summary>
        protected void internalDismissed(ToastNotification sender, Windows.UI.Notifications.ToastDismissedEventArgs e)
        {
            EventHandler<ToastDismissedEventArgs> handler = null;

            switch (e.Reason)
            {
                case Windows.UI.Notifications.ToastDismissalReason.ApplicationHidden:
                    {
                        handler = DismissedEvent;
                        if (handler != null)
                        {
                            handler(this, new ToastDismissedEventArgs(ToastDismissalReason.ApplicationHidden));
                        }
                    }
                    break;
                case Windows.UI.Notifications.ToastDismissalReason.TimedOut:
                    {
                        handler = DismissedEvent;
                        if (handler != null)
                        {
                            handler(this, new ToastDismissedEventArgs(ToastDismissalReason.TimedOut));
                        }
                    }
                    break;
                case Windows.UI.Notifications.ToastDismissalReason.UserCanceled:
                    {
                        handler = DismissedEvent;
                        if (handler != null)
                        {
                            handler(this, new ToastDismissedEventArgs(ToastDismissalReason.UserCanceled));
                        }
                    }
                    break;
            }
        }
        /// <summary>
        /// The runtime's ErrorCode is passed through unchanged inside the new ToastFailedEventArgs.
        /// </summary>
        protected void internalFailed(ToastNotification sender, Windows.UI.Notifications.ToastFailedEventArgs e)
        {
            EventHandler<ToastFailedEventArgs> handler = FailedEvent;
            if (handler != null)
            {
                handler(this, new ToastFailedEventArgs(e.ErrorCode));
            }
        }

        /// <summary>
        /// Show and Hide both use the single notification created in the constructor, so Hide
        /// targets exactly what Show displayed.
        /// </summary>
        public void Show()
        {
            manager.Show(toast);
        }

        public void Hide()
        {
            manager.Hide(toast);
        }
    }

    /// <summary>
    /// Carries the failure from the runtime's toast Failed event; the value is fixed at
    /// construction.
    /// </summary>
    public class ToastFailedEventArgs : EventArgs
    {
        private Exception m_ErrorCode;
        public Exception ErrorCode
        {
            get
            {
                return m_ErrorCode;
            }
        }

        public ToastFailedEventArgs(Exception ErrorCode)
        {
            m_ErrorCode = ErrorCode;
        }
    }

    /// <summary>
    /// Read-only holder for a local dismissal reason, created by internalDismissed.
    /// </summary>
    public class ToastDismissedEventArgs : EventArgs
    {
        private ToastDismissalReason m_Reason;
        public ToastDismissalReason Reason
        {
            get
            {
                return m_Reason;
            }
        }

        public ToastDismissedEventArgs(ToastDismissalReason Reason)
        {
            m_Reason = Reason;
        }
    }

    /// <summary>
    /// Local counterpart of the three runtime dismissal reasons that internalDismissed translates.
    /// </summary>
    public enum ToastDismissalReason : int
    {
        ApplicationHidden = 0,
        TimedOut = 1,
        UserCanceled = 2,
    }
}

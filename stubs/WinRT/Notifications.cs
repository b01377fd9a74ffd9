// Plain stand-in for Windows' notification centre (Windows.UI.Notifications and
// Windows.Foundation of the Windows Runtime), which is part of Windows and not here. A shown toast
// is written to standard output with its app ID; hiding a shown toast dismisses it.
using System;
using System.Collections.Generic;
using Windows.Data.Xml.Dom;

namespace Windows.Foundation
{
    public delegate void TypedEventHandler<TSender, TResult>(TSender sender, TResult args);
}

namespace Windows.UI.Notifications
{
    using Windows.Foundation;

    public enum ToastTemplateType { ToastText02 = 5 }

    public enum ToastDismissalReason { UserCanceled = 0, ApplicationHidden = 1, TimedOut = 2 }

    public static class ToastNotificationManager
    {
        public static XmlDocument GetTemplateContent(ToastTemplateType type)
        {
            var template = new XmlDocument();
            template.LoadXml("<toast><visual><binding template=\"" + type + "\"><text id=\"1\"></text><text id=\"2\"></text></binding></visual></toast>");
            return template;
        }

        public static ToastNotifier CreateToastNotifier(string applicationId) { return new ToastNotifier(applicationId); }
    }

    public sealed class ToastNotifier
    {
        readonly string applicationId;
        readonly HashSet<ToastNotification> shown = new HashSet<ToastNotification>();

        internal ToastNotifier(string applicationId) { this.applicationId = applicationId; }

        public void Show(ToastNotification notification)
        {
            shown.Add(notification);
            Console.WriteLine("Toast [" + applicationId + "] " + notification.Content.GetXml());
        }

        public void Hide(ToastNotification notification)
        {
            if (shown.Remove(notification))
                notification.OnDismissed(ToastDismissalReason.ApplicationHidden);
        }
    }

    public sealed class ToastNotification
    {
        public ToastNotification(XmlDocument content) { Content = content; }

        public XmlDocument Content { get; }

        /// <summary>
        /// This stub never raises Activated or Failed, and raises Dismissed only through
        /// ToastNotifier.Hide. Windows raises them when the user clicks the toast, when it fails,
        /// when it times out or when the user closes it.
        /// </summary>
        public event TypedEventHandler<ToastNotification, object> Activated;
        public event TypedEventHandler<ToastNotification, ToastDismissedEventArgs> Dismissed;
        public event TypedEventHandler<ToastNotification, ToastFailedEventArgs> Failed;

        internal void OnDismissed(ToastDismissalReason reason)
        {
            Dismissed?.Invoke(this, new ToastDismissedEventArgs(reason));
        }
    }

    public sealed class ToastDismissedEventArgs
    {
        internal ToastDismissedEventArgs(ToastDismissalReason reason) { Reason = reason; }

        public ToastDismissalReason Reason { get; }
    }

    public sealed class ToastFailedEventArgs
    {
        public Exception ErrorCode { get; }
    }
}

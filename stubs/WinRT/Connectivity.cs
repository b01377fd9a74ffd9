// Plain stand-in for Windows' network status (Windows.Networking.Connectivity of the Windows
// Runtime), which is part of Windows and not here; it answers from this machine's network
// interfaces through System.Net.NetworkInformation.
using System.Linq;
using System.Net.NetworkInformation;

namespace Windows.Networking.Connectivity
{
    public enum NetworkConnectivityLevel { None, LocalAccess, ConstrainedInternetAccess, InternetAccess }

    public enum NetworkCostType { Unknown, Unrestricted, Fixed, Variable }

    public static class NetworkInformation
    {
        /// <summary>Null where no interface but loopback is up.</summary>
        public static ConnectionProfile GetInternetConnectionProfile()
        {
            var up = NetworkInterface.GetAllNetworkInterfaces()
                .Where(n => n.NetworkInterfaceType != NetworkInterfaceType.Loopback && n.OperationalStatus == OperationalStatus.Up)
                .ToList();
            if (up.Count == 0) return null;
            bool gateway = up.Any(n => n.GetIPProperties().GatewayAddresses.Count > 0);
            return new ConnectionProfile(gateway ? NetworkConnectivityLevel.InternetAccess : NetworkConnectivityLevel.LocalAccess);
        }
    }

    public sealed class ConnectionProfile
    {
        readonly NetworkConnectivityLevel level;

        internal ConnectionProfile(NetworkConnectivityLevel level) { this.level = level; }

        public NetworkConnectivityLevel GetNetworkConnectivityLevel() { return level; }

        public ConnectionCost GetConnectionCost() { return new ConnectionCost(); }
    }

    public sealed class ConnectionCost
    {
        public NetworkCostType NetworkCostType { get { return NetworkCostType.Unrestricted; } }
    }
}

using System;
using System.Linq;
using System.Net.NetworkInformation;
using System.Management;

namespace ZenlaVia.Core.Utils
{
    public class ComputerUtil
    {
        /// <summary>
        /// Concatenates, with no separator, every unicast address of Ethernet adapters whose family
        /// is InterNetwork (IPv4). It returns an empty string when none match.
        /// </summary>
        public static string getNetworkMax()
        {
            NetworkInterface[] n = NetworkInterface.GetAllNetworkInterfaces();
            string str = string.Empty;
            foreach (NetworkInterface net in n)
            {
                if (net.NetworkInterfaceType == NetworkInterfaceType.Ethernet)
                {
                    IPInterfaceProperties pp = net.GetIPProperties();
                    UnicastIPAddressInformationCollection col = pp.UnicastAddresses;
                    foreach (UnicastIPAddressInformation ua in col)
                    {
                        if (ua.Address.AddressFamily == System.Net.Sockets.AddressFamily.InterNetwork) str += ua.Address.ToString();
                    }
                }
            }
            return str;
        }

        /// <summary>
        /// Concatenates, with no separator, the MAC addresses of IP-enabled adapters whose service
        /// name contains none of the listed substrings. It returns an empty string when none
        /// remain.
        /// </summary>
        public static string GetMacAddress()
        {
            ManagementObjectCollection moc;
            try
            {
                ManagementClass mc = new ManagementClass("Win32_NetworkAdapterConfiguration");
                moc = mc.GetInstances();
            }
            catch (NotImplementedException)
            {
                // No WMI here (Mono): the physical addresses of the adapters that are up, in WMI's MACAddress form.
                return string.Concat(NetworkInterface.GetAllNetworkInterfaces()
                    .Where(n => n.OperationalStatus == OperationalStatus.Up && n.NetworkInterfaceType != NetworkInterfaceType.Loopback)
                    .Select(n => string.Join(":", n.GetPhysicalAddress().GetAddressBytes().Select(b => b.ToString("X2")))));
            }
            string MACAddress = string.Empty;
            foreach (ManagementObject mo in moc)
            {
                string serviceName = mo["ServiceName"] as string;
                //过滤掉虚拟网卡
                if (!(bool)mo["IPEnabled"])
                    continue;

                // The match is a case-insensitive substring test on the service name.
                if (serviceName.ToLower().Contains("vmnetadapter")
                    || serviceName.ToLower().Contains("ppoe")
                    || serviceName.ToLower().Contains("bthpan")
                    || serviceName.ToLower().Contains("tapvpn")
                    || serviceName.ToLower().Contains("ndisip")
                    || serviceName.ToLower().Contains("sinforvnic"))
                    continue;

                MACAddress += mo["MACAddress"];
                mo.Dispose();
            }
            return MACAddress;
        }

    }
}

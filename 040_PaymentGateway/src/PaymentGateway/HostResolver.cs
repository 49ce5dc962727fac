/*
 * Turns a host name or address text into one IPAddress. Empty or null input means the local
 * machine's name, literal addresses are parsed without a DNS lookup, and other names are resolved
 * through DNS.
 */
using System;
using System.Net;
using System.Net.Sockets;
namespace PaymentGateway{
    internal sealed class HostResolver {
        internal static IPAddress ResolveHost(String host) {
            if(host == null || host.Length == 0) {
                host = Dns.GetHostName();
            }
            return ResolveAddress(host, false);
        }

        private static IPAddress ResolveAddress(String host, bool useIPv6){
            IPAddress parsed;
            //Check if ip address is literal
            if(IPAddress.TryParse(host, out parsed)){
                return parsed;
            }
            else{
               IPHostEntry entry = Dns.Resolve(host);
                //Get the first IPAddress of the requested family, or else the first one
               if(entry.AddressList.Length > 0){
                    // Prefers the first address of the requested family, which is IPv4 here
                    // because ResolveHost passes false; if none matches, the first address of any
                    // family is returned, and an empty list raises UnknownHostException.
                    IPAddress[] addresses = entry.AddressList;
                    foreach(IPAddress address in addresses) {
                        if((int)address.AddressFamily == (useIPv6 ? (int)AddressFamily.InterNetworkV6 : (int)AddressFamily.InterNetwork)) {
                            return address;
                        }
                    }
                    return entry.AddressList[0];
                } else throw new UnknownHostException();
            }
        }

        internal static IPAddress GetLocalAddress() {
            return ResolveHost("");
        }
    }
}

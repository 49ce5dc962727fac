/*
 * Groups thin static wrappers over array copying, threading monitors, DNS, dictionaries and socket
 * endpoints. Most members forward to one framework call; the ones with logic pick an address of a
 * requested IP family, snapshot a Hashtable before enumerating its keys, and turn a missing socket
 * or endpoint into 0 or an empty string.
 */
using System;
using System.Collections;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace PaymentGateway{
    /// <summary>
    /// Provides implementations for commonly used accessors and methods. 
    /// </summary>
    internal sealed class RuntimeHelper{

        public static void CopyBytes(byte[] source, int sourceIndex, byte[] destination, int destinationIndex, int length) {
            Array.Copy(source, sourceIndex, destination, destinationIndex, length);
        }

        public static Thread CurrentThread(){
            return Thread.CurrentThread;
        }

        public static void PulseAll(Object target){
            Monitor.PulseAll(target);
        }

        /// <summary>
        /// Monitor.Wait requires the caller to hold the lock on target; it releases that lock,
        /// waits up to timeout milliseconds or until pulsed, then reacquires it.
        /// </summary>
        public static void WaitOn(Object target, int timeout){
            Monitor.Wait(target, timeout);
        }

        public static String GetHostName(){
            return Dns.GetHostName();
        }

        public static bool IsIPv6(IPAddress address){
            return (address.AddressFamily == AddressFamily.InterNetworkV6);
        }

        /// <summary>
        /// Returns the first DNS address whose family matches the request, with no fallback to the
        /// other family. Lookup failures are wrapped by CodedException(ex), which takes a
        /// SocketException's error code or 700 otherwise and prefixes the message with "System
        /// error: "; finding no matching address raises code 0.
        /// </summary>
        public static IPAddress ResolveAddress(String host, bool useIPv6){
            IPAddress[] addresses = null;
            try{
                addresses = Dns.GetHostAddresses(host);
            }
            catch (System.Exception ex){
                throw new CodedException(ex);
            }
            for(int index = 0; index < addresses.Length; index++){
                if(useIPv6 && IsIPv6(addresses[index]))
                    return addresses[index];
                else if(!useIPv6 && !IsIPv6(addresses[index]))
                    return addresses[index];
            }
            throw new CodedException(0, "Could not detect an IPv" + (useIPv6 ? "6" : "4") + " address for hostname \"" + host + "\".");
        }

        public static String ResolveAddressText(String host, bool useIPv6){
            return ResolveAddress(host, useIPv6).ToString();
        }

        public static Object GetValue(IDictionary dictionary, Object key){
            return dictionary[key];
        }

        public static void SetValue(IDictionary dictionary, Object key, Object value){
            dictionary[key] = value;
        }

        /// <summary>
        /// Only a Hashtable is cloned, so its keys are enumerated from a shallow copy and later
        /// changes to the original do not disturb the enumerator; other dictionaries are enumerated
        /// live.
        /// </summary>
        public static IEnumerator GetKeyEnumerator(IDictionary dictionary){
            if(dictionary is Hashtable){
                //Protect against modification during iteration
                dictionary = (IDictionary)((Hashtable)dictionary).Clone();
            }
            return GetCollectionEnumerator(dictionary.Keys);
        }

        public static IEnumerator GetCollectionEnumerator(ICollection collection){
            return collection.GetEnumerator();
        }

        public static int GetCount(IDictionary dictionary){
            return dictionary.Count;
        }

        /// <summary>
        /// This and the three endpoint getters below return 0 or an empty string when the socket or
        /// its endpoint is null, and otherwise cast the endpoint to IPEndPoint.
        /// </summary>
        public static int GetLocalPort(Socket socket){
            if(socket == null || socket.LocalEndPoint == null)
                return 0;
            else return ((IPEndPoint)socket.LocalEndPoint).Port;
        }

        public static String GetLocalAddress(Socket socket){
            if(socket == null || socket.LocalEndPoint == null)
                return "";
            else return ((IPEndPoint)socket.LocalEndPoint).Address.ToString();
        }

        public static String GetRemoteAddress(Socket socket){
            if(socket == null || socket.RemoteEndPoint == null)
                return "";
            else return ((IPEndPoint)socket.RemoteEndPoint).Address.ToString();
        }

        public static int GetRemotePort(Socket socket){
            if(socket == null || socket.RemoteEndPoint == null)
                return 0;
            else return ((IPEndPoint)socket.RemoteEndPoint).Port;
        }

    }
}

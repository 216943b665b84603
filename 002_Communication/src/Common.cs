/*
 * Static helpers for byte arrays, Windows serial ports, the administrator check and the Windows
 * proxy setting. getSerialPorts uses WMI only when running as administrator and falls back to
 * SerialPort.GetPortNames when that finds nothing. It then orders the ports by number and can drop
 * USB or virtual ports, which isUSB_COM and isVirtual_COM detect through the SERIALCOMM registry
 * map. isExists_COM rebuilds the full list on every call. PIPEs holds a named pipe name.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO.Ports;
using System.Linq;
using System.Management; //System.Management.dll
using System.Security.Principal;
using Microsoft.Win32; // Microsoft.Win32.dll
using System.Net;

namespace Communication
{
    public static class Common
    {
        /// <summary>
        /// Compares the last compare.Length bytes of source with compare, since i counts down, so
        /// source.Length - i walks forward through the suffix. For source {1,2,13,10} and compare
        /// {13,10}, i=2 checks source[2] against compare[0], then i=1 checks source[3] against
        /// compare[1], giving true. An empty compare, or a source shorter than compare, gives
        /// false.
        /// </summary>
        public static bool ArraysEndsWith(ref byte[] source, ref byte[] compare)
        {
            bool ret = false;

            if (compare.Length > 0 && source.Length >= compare.Length)
            {
                bool diff = false;
                for (int i = compare.Length; i > 0; i--)
                {
                    if (source[(source.Length - i)] != compare[(compare.Length - i)])
                    {
                        diff = true;
                        break;
                    }
                }
                if(!diff) ret = true;
            }

            return ret;
        }

        /// <summary>
        /// Cuts source into consecutive chunks of maxSize bytes, with the last one possibly
        /// shorter. A full chunk is flushed only when another byte arrives, so 10 bytes with
        /// maxSize 4 give chunks of 4, 4 and 2. An empty source gives an empty list.
        /// </summary>
        public static List<byte[]> SplitBytes(ref byte[] source, int maxSize)
        {
            List<byte[]> retList = new List<byte[]>();
            var outByteList = new List<byte>();
            for (var i = 0; i < source.Length; i++)
            {
                if (outByteList.Count == maxSize)
                {
                    retList.Add(outByteList.ToArray());
                    outByteList.Clear();
                }
                outByteList.Add(source[i]);
            }

            if (outByteList.Count > 0)//if anything left
            {
                retList.Add(outByteList.ToArray());
            }
            outByteList.Clear();
            outByteList = null;
            return retList;
        }

        /// <summary>
        /// If the current identity cannot be queried, the error goes to debug output and the result
        /// is false.
        /// </summary>
        public static bool IsUserAdministrator()
        {
            bool ret = false;
            try
            {
                WindowsIdentity user = WindowsIdentity.GetCurrent();
                WindowsPrincipal principal = new WindowsPrincipal(user);
                ret = principal.IsInRole(WindowsBuiltInRole.Administrator);
            }
            catch (Exception ex)
            {
                System.Diagnostics.Debug.WriteLine(ex.Message);
            }
            return ret;
        }

        public static string[] getSerialPorts(bool showUSB = true, bool showVirtual = true)
        {
            List<string> comports = new List<string>();
            //get com ports through WMI (to catch comports > 9)
            if (IsUserAdministrator())
            {
                try
                {
                    using (ManagementObjectSearcher searcher = new ManagementObjectSearcher("root\\WMI", "SELECT PortName FROM MSSerial_PortName"))
                    using (ManagementObjectCollection results = searcher.Get())
                    foreach (ManagementObject qObj in results)
                    {
                        if (qObj != null)
                        {
                            Object val = qObj["PortName"];
                            // Only values whose trimmed, upper-cased text starts with COM are
                            // kept, but they are added as read.
                            if (val != null && val.ToString().ToUpper().Trim().StartsWith("COM"))
                                comports.Add(val.ToString());
                        }
                    }
                }
                catch
                {
                    // A WMI failure discards any partial list, so the fallback below fills it
                    // instead.
                    comports.Clear();
                }
            }

            //if no com ports were found through WMI, get standard settings from microsoft
            if (comports.Count == 0)
            {
                foreach (string com in System.IO.Ports.SerialPort.GetPortNames())
                {
                    if (com.ToUpper().Trim().StartsWith("COM"))
                        comports.Add(com);
                }
            }

            //order list
            if (comports.Count > 0)
            {
                // Ports are reduced to their numbers and sorted as integers, so COM10 follows COM9
                // rather than COM1. Any name whose text after COM is not an integer is dropped,
                // and the rest are rebuilt, so "com3" becomes "COM3".
                comports.Sort();
                List<int> comportsInt = new List<int>();
                foreach (string com in comports)
                {
                    string c = com.ToUpper();
                    if (c.StartsWith("COM"))
                    {
                        int num = -1;
                        if (int.TryParse(c.Substring(3), out num))
                            comportsInt.Add(num);
                    }
                }
                comportsInt.Sort();
                comports.Clear();
                foreach (int c in comportsInt)
                    comports.Add("COM" + c.ToString());
            }

            //filter com ports
            if (!showUSB || !showVirtual)
            {
                // Ports to drop are collected first and removed afterwards, because a List cannot
                // change while foreach enumerates it.
                List<string> tempNames = new List<string>();
                foreach (string port in comports)
                    if ((!showUSB && isUSB_COM(port)) || (!showVirtual && isVirtual_COM(port)))
                        tempNames.Add(port);

                foreach (string port in tempNames)
                    if (comports.Contains(port)) comports.Remove(port);
            }
            return comports.ToArray();
        }

        /// <summary>
        /// SERIALCOMM value data holds the port name and the value name holds the device. A port
        /// whose device does not start with \DEVICE\SERIAL counts as USB. A port missing from the
        /// map, or any registry error, gives false.
        /// </summary>
        public static bool isUSB_COM(string port)
        {
            bool ret = false;
            port = port.ToUpper().Trim();

            try
            {
                using (RegistryKey rk = Registry.LocalMachine.OpenSubKey("HARDWARE\\DEVICEMAP\\SERIALCOMM"))
                foreach (string s in rk.GetValueNames())
                {
                    string com = rk.GetValue(s).ToString().ToUpper().Trim();
                    if (com == port)
                    {
                        ret = !s.ToUpper().StartsWith("\\DEVICE\\SERIAL");
                        break;
                    }
                }
            }
            catch { }

            return ret;
        }

        /// <summary>
        /// Calls getSerialPorts with no filtering, so the WMI or port queries run on each call. The
        /// comparison ignores case and surrounding spaces.
        /// </summary>
        public static bool isExists_COM(string port)
        {
            //search on standard list
            foreach (string c in getSerialPorts())
                if (c.ToLower().Trim() == port.ToLower().Trim()) return true;

            return false;
        }

        /// <summary>
        /// Same SERIALCOMM lookup as isUSB_COM, but a port is virtual when its device name contains
        /// "com0com", ignoring case.
        /// </summary>
        public static bool isVirtual_COM(string port)
        {
            bool ret = false;
            port = port.ToUpper().Trim();

            try
            {
                using (RegistryKey rk = Registry.LocalMachine.OpenSubKey("HARDWARE\\DEVICEMAP\\SERIALCOMM"))
                foreach (string s in rk.GetValueNames())
                {
                    string com = rk.GetValue(s).ToString().ToUpper().Trim();
                    if (com == port)
                    {
                        ret = s.ToLower().Contains("com0com");
                        break;
                    }
                }
            }
            catch { }

            return ret;
        }

        /// <summary>
        /// Returns proxy address of Internet Options setted on Windows
        /// </summary>
        public static WebProxy getProxy()
        {
            // Callers always get an object. It has no address when ProxyEnable is missing, is "0"
            // or cannot be read.
            WebProxy wProxy = new WebProxy();

            bool proxyEnabled = false;
            // CreateSubKey opens the current user's key, creating it if absent, so registry is not
            // null below.
            RegistryKey registry = Registry.CurrentUser.CreateSubKey("Software\\Microsoft\\Windows\\CurrentVersion\\Internet Settings", RegistryKeyPermissionCheck.ReadSubTree);
            try
            {
                if (registry.GetValue("ProxyEnable") != null && registry.GetValue("ProxyEnable").ToString() != "0")
                {
                    proxyEnabled = true;
                }
            }
            catch (Exception ex)
            {
                Debug.WriteLine(ex.Message);
            }

            if (proxyEnabled)
            {
                try
                {
                    if (registry.GetValue("ProxyServer") != null)
                    {
                        string url = registry.GetValue("ProxyServer").ToString();
                        if (!url.ToLower().StartsWith("http://") && !url.ToLower().StartsWith("https://"))
                            url = "http://" + url.Trim();
                        wProxy.Address = new Uri(url);
                        wProxy.UseDefaultCredentials = true;
                    }
                }
                catch (Exception ex)
                {
                    Debug.WriteLine(ex.Message);
                }
            }
            registry.Close();

            return wProxy;
        }

    }


    /// <summary>
    /// Classe com constantes de nomes NamedPipes
    /// </summary>
    public class PIPEs
    {
        public PIPEs()
        {
        }

        /// <summary>
        /// NamedPipe Server to Dini Simulator log
        /// </summary>
        public static string PIPE_SOFTWARE_DINI_SIMULATOR = "DINI_SIMULATOR";
    }
}

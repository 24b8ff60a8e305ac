/*
 * Reads the executing assembly's title and file version through reflection and returns them as
 * strings, falling back to an empty string when the lookup throws.
 */
using System;
using System.Runtime.Serialization.Json;
using System.Xml.Serialization;
using log4net;

namespace SystemInfo
{
    class Attributes
    {
        public static string get_module_name()
        {
            string strResult = string.Empty;

            try
            {
                // GetExecutingAssembly is the assembly that contains this class. When the
                // attribute is absent, the null-conditional yields null, so a caller can receive
                // null rather than an empty string.
                strResult = (System.Attribute.GetCustomAttribute(System.Reflection.Assembly.GetExecutingAssembly(), typeof(System.Reflection.AssemblyTitleAttribute), false) as System.Reflection.AssemblyTitleAttribute)?.Title;
            }
            catch
            {
                strResult = string.Empty;
            }

            return strResult;
        }

        public static string get_module_version()
        {
            string strResult = string.Empty;

            try
            {
                strResult = (System.Attribute.GetCustomAttribute(System.Reflection.Assembly.GetExecutingAssembly(), typeof(System.Reflection.AssemblyFileVersionAttribute), false) as System.Reflection.AssemblyFileVersionAttribute)?.Version;
            }
            catch
            {
                strResult = string.Empty;
            }

            return strResult;
        }
    }
}

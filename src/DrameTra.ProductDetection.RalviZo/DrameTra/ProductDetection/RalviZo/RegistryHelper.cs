/*
 * Maps the machine-wide SelectedLocation registry value to a location code, "US" or "CDN", which
 * Detector uses to pick the product name and code.
 */
using System;
using Microsoft.Win32;

namespace DrameTra.ProductDetection.RalviZo
{
    static class RegistryHelper
    {
        public static String GetSelectedLocation()
        {
            var val = "US";
            try
            {
                using (var key = Registry.LocalMachine.OpenSubKey(@"Software\Sage\RalviZoIntelligence"))
                
                {
                    if (key != null)
                    {
                        var result = key.GetValue("SelectedLocation");
                        if (result != null)
                        {
                            // Only "2" yields "CDN". A "1", any other string, or a missing key or
                            // value leaves the default "US". A value of non-string type makes the
                            // cast throw, and the catch below passes that exception on to the
                            // caller.
                            switch ((string) result)
                            {
                                case "1":
                                    val = "US";
                                    break;
                                case "2":
                                    val = "CDN";
                                    break;
                            }
                        }
                    }

                }

            }
            catch (Exception ex)
            {
                throw ex;
            }
            return val;
        }
    }
}

/*
 * Exposes the web-service addresses as composite format strings; callers fill the numbered
 * placeholders with string.Format. BetaChannel is read on every property get, so a change to the
 * setting applies at the next access. Reading it throws if the property is missing or not a bool.
 */
using System.Windows;

namespace Meteonorm7.Models
{
    // This class contains all the URLs for all the web services. Most of them switch
    // between the beta URLs and the non-beta URLs depending on the beta channel setting.
    public static class WebserviceLayerUrls
    {
        /// <summary>
        /// Placeholders: {0} latitude, {1} longitude, {2} key. The key is the first query parameter
        /// but the last argument.
        /// </summary>
        public static string HorizonService
        {
            get
            {
                if ((bool) Application.Current.Properties["BetaChannel"])
                {
                    return
                        "https://mdx.beta.weatherservice.example/api_v1?key={2}&service=meteonorm&action=legacyhorizon&lat={0}&lon={1}";
                }
                else
                {
                    return "https://mdx.weatherservice.example/api_v1?key={2}&service=meteonorm&action=legacyhorizon&lat={0}&lon={1}";
                }
            }
        }

        
        /// <summary>
        /// Both branches return the same string. Placeholders: {0},{1} latitude and longitude, {2}
        /// altitude, {3} period.
        /// </summary>
        public static string MonthlyDataService
        {
            get
            {
                if ((bool) Application.Current.Properties["BetaChannel"])
                {
                    return
                        "http://stratus.weatherservice.example/mn_serv/mn_serv.aspx?variant=xml&latlon={0},{1}&altitude={2}&period={3}";
                }
                else
                {
                    return
                        "http://stratus.weatherservice.example/mn_serv/mn_serv.aspx?variant=xml&latlon={0},{1}&altitude={2}&period={3}";
                }
            }
        }

        /// <summary>
        /// This address does not depend on the beta channel and has no placeholders.
        /// </summary>
        public static string UpdateService
        {
            get
            {
                return "https://secure.solardata.example/api_v1/update";
            }
        }
        /// <summary>
        /// Placeholders: {0} action, {1} subscription name, {2} serial.
        /// </summary>
        public static string SubscriptionCheckService
        {
            get
            {
                if ((bool) Application.Current.Properties["BetaChannel"])
                {
                    return
                        "https://secure.beta.weatherservice.example/api_v1/subscription?action={0}&subscriptionname={1}&serial={2}";
                }
                else
                {
                    return
                       "https://secure.solardata.example/api_v1/subscription?action={0}&subscriptionname={1}&serial={2}";
                }
            }
        }

        /// <summary>
        /// Seven arguments in order: latitude, longitude, time period, periodicity, key, month,
        /// year. The response format is fixed to CSV.
        /// </summary>
        public static string TimeseriesService
        {
            get
            {
                if ((bool) Application.Current.Properties["BetaChannel"])
                {
                    return
                        "https://timeseries.beta.weatherservice.example/api/timeseries?lat={0}&lon={1}&timeperiod={2}&periodicity={3}&key={4}&format=csv&month={5}&year={6}";
                }
                else
                {
                    return
                        "https://timeseries.weatherservice.example/api/timeseries?lat={0}&lon={1}&timeperiod={2}&periodicity={3}&key={4}&format=csv&month={5}&year={6}";
                }
            }
        }
    }
}

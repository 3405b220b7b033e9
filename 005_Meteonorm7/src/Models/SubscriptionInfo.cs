/*
 * Holds a subscription's name, expiry, request limit and usage, and builds a translated one-line
 * status text from them.
 */
using System;
using SelratorGUI.Translation;

namespace Meteonorm7.Models
{
    public class SubscriptionInfo
    {
        public string SubscriptionName { get; set; }
        public DateTime? Expiration { get; set; }
        public int RequestLimit { get; set; }
        public int RequestCounter { get; set; }
        public bool RequestingAllowed { get; set; }

        /// <summary>
        /// For example, with RequestLimit 500 and RequestCounter 450, 50 requests are left, which
        /// is under 100, so the count is appended to the expiry date. With 300 left, only the date
        /// is shown. Without an expiration the count is always shown. The format strings are
        /// translated before formatting, so each translation must keep its {0}/{1} placeholders.
        /// </summary>
        public string GetInfoString()
        {
            var infoString = "";
            var requestsLeft = RequestLimit - RequestCounter;

            if (Expiration != null)
            {
                var expirationString = Expiration.Value.ToString("yyyy-MM-dd");
                if (requestsLeft < 100)
                {
                    infoString = string.Format("Expires on {0}, {1} requests left.".Translate(), expirationString,
                        requestsLeft);
                }
                else
                {
                    infoString = string.Format("Expires on {0}.".Translate(), expirationString);
                }
            }
            else
            {
                infoString = string.Format("{0} requests left.".Translate(), requestsLeft);
            }

            return infoString;
        }
    }
}

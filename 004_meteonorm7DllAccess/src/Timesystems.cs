using System.ComponentModel;

namespace meteonorm7DllAccess
{
    /** @file Timesystems.cs
        @brief Time systems for hourly or finer time resolution data.
        @details In the legal system, differences to standard times (for example 1 hour
        offset for summer time) are considered. In the solar system, global radiation is
        not shifted temporally.
    */
    public enum Timesystems
    {
        [Description("Legal")]      Legal = 0,
        [Description("Solar")]      Solar = 2
    };
}

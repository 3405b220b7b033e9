using System.ComponentModel;

namespace meteonorm7DllAccess
{
    /** @file LocationTypes.cs
        @brief Types of location source files from which the site location parameters are taken.
        @details The background for some locations are climate data from synthetic years, and
        many locations are simply undefined. Other types refer to measurement stations.
    */
    public enum LocationTypes
    {
        [Description("Undefined")]          Undefined = 0,
        [Description("Weather station")]    Weatherstation = 3,
        [Description("Weather station w/o global radiation")]                    WeatherstationWithoutGlobalRadiation = 10,
        [Description("Interpolated city")]  City = 9,
        [Description("Design Reference Year")]          DRY = 1,
        [Description("User defined")]       Userdefined = 5,
        [Description("Batch mode user defined")]        BatchMode = 6

    };
}

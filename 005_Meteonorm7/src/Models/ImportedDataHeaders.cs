namespace Meteonorm7.Models
{
    /// <summary>
    /// Parameters of imported monthly data
    /// </summary>
    public enum ImportedDataHeaders
    {
        gh,     // global radiation
        dh,     // diffuse radiation
        tt,     // air temperature
        td,     // dew point temperature
        ff,     // wind speed
        rr,     // precipitation
        rd,     // days with precipitation
        tddmin, // daily minimum temperature
        tddmax, // daily maximum temperature
        thmin,  // hourly minimum temperature
        thmax,  // hourly maximum temperature
        y       // year
    }
}

using System.ComponentModel;

namespace Meteonorm7.Models
{
    // Settings of a user format (.muf). The numbers are the indexes that the calculation chain
    // reads from the file (StraMonIndex, StrahlIndex, TempIndex, WindIndex, DruckIndex,
    // TrennIndex, chkKopfzeilen) and that the output writers turn into units.

    public enum UnitMonthlyValues
    {
        [Description("W/m2")] Wm2 = 0,
        [Description("MJ/m2")] MJm2 = 1,
        [Description("kJ/m2")] kJm2 = 2,
        [Description("btu/ft2")] btuft2 = 3,
        [Description("kWh/m2")] kWhm2 = 4,
        [Description("Wh/m2")] Whm2 = 5,
        [Description("kWh/m2d")] kWhm2d = 6
    }

    public enum UnitHourlyValues
    {
        [Description("W/m2")] Wm2 = 0,
        [Description("MJ/m2")] MJm2 = 1,
        [Description("kJ/m2")] kJm2 = 2,
        [Description("btu/ft2")] btuft2 = 3,
        [Description("kWh/m2")] kWhm2 = 4
    }

    public enum UnitTemperature
    {
        [Description("C")] Celsius = 0,
        [Description("1/10 C")] TenthCelsius = 1,
        [Description("F")] Fahrenheit = 2
    }

    public enum UnitWind
    {
        [Description("m/s")] MetersPerSecond = 0,
        [Description("1/10 m/s")] TenthMetersPerSecond = 1,
        [Description("kt")] Knots = 2,
        [Description("km/h")] KilometersPerHour = 3
    }

    public enum UnitAirPressure
    {
        [Description("hPa")] hPa = 0,
        [Description("inch hg")] inchHg = 1
    }

    /// <summary>
    /// Separator between the columns
    /// </summary>
    public enum Hyphen
    {
        commata = 0,
        tab = 1,
        semicolon = 2,
        freeEntry = 3
    }

    /// <summary>
    /// Whether the file starts with header lines
    /// </summary>
    public enum Headers
    {
        [Description("No header")] None = 0,
        [Description("Header lines")] Yes = 1
    }
}

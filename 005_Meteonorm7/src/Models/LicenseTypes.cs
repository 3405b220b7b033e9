using System.ComponentModel;

namespace Meteonorm7.Models
{
    /// <summary>
    /// Status of a licence: the licence server's "errorcode" values (LicenseImporter casts them),
    /// and the local states ServerError, MissingSerial and UnknownError.
    /// The server's numbering was not part of the sources; these values must be checked against it.
    /// </summary>
    public enum LicenseErrorCodes
    {
        Ok = 0,
        OK = Ok,
        InvalidSerial = 1,
        InactiveSerial = 2,
        AlreadyInUseSerial = 3,
        LockedSerial = 4,
        LicenseExpired = 5,
        Revoked = 6,
        ServerError = 97,
        MissingSerial = 98,
        UnknownError = 99
    }

    /// <summary>
    /// Kind of licence, as Serial.GetLicenseType derives it from the serial (0 = invalid serial).
    /// Serials of any other kind are not valid (LicenseManager.LicenseIsValid).
    /// The numbering was not part of the sources; these values must be checked against real serials.
    /// </summary>
    public enum LicenseType
    {
        Demo = 1,
        Full = 2,
        Tutorial = 3,
        Horicatcher = 4
    }

    /// <summary>
    /// Options a licence may carry, as numbers in the licence file and the server's answer
    /// </summary>
    public enum LicenseOptions
    {
        [Description("Internal use (no limit on selected locations)")] SelratorInternal = 1,
        [Description("SIA 2028 design reference years, part 1")] Sia2028P1 = 2,
        [Description("SIA 2028 design reference years, part 3")] Sia2028P3 = 3
    }
}

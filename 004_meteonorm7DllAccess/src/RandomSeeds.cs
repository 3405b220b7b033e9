namespace meteonorm7DllAccess
{
    // Possible seeds to initiate random number generator
    public enum RandomSeeds
    {
        Automatic = 0, // pseudo random seed
        One = 1,
        Two = 2,
        Three = 3,
        Four = 4,
        Five = 5,
        Six = 6,
        Seven = 7,
        Eight = 8,
        Nine = 9,
        Ten = 10,
        Twenty = 20,
        Thirty = 30,
        Fourty = 40,
        Hundred = 100
    }
}

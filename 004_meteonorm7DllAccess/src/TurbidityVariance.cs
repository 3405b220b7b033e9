/*
 * Whether turbidity varies or stays constant; Variable is 0 and so the default.
 */
namespace meteonorm7DllAccess
{
    public enum TurbidityVariance
    {
        Variable = 0,
        Constant = 1
    }
}

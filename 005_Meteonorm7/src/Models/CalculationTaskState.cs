/*
 * Four states a calculation task can be in.
 */
namespace Meteonorm7.Models
{
    public enum CalculationTaskState
    {
        New,
        Calculating,
        Done,
        Canceled
    }
}

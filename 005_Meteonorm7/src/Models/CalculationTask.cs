/*
 * Records one pending calculation: the location is kept only by its unique ID, and the task starts
 * in the New state, which the queue later moves to Calculating and Done.
 */
namespace Meteonorm7.Models
{
	public class CalculationTask
	{
		public string LocationID { get; private set; }
		public DataSettings Settings { get; private set; }
		public CalculationTaskState State { get; set; }
		public string ErrorMessage { get; set; }

		public CalculationTask(Location currentLocation, DataSettings currentSettings)
		{
			LocationID = currentLocation.uniqueID;
			Settings = currentSettings;
			State = CalculationTaskState.New;
		}
	}
}

using Meteonorm7.Helpers.Misc;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;


namespace Meteonorm7.Models
{
	/// <summary>
	/// A queue holding all calculation tasks
	/// and executing 1 task after another, until the queue is emptied
	/// </summary>
	public class CalculationQueue
	{
		public delegate void CalculationQueueEventHandler(CalculationTask task);
		public delegate void CalculationQueueGeneralEventHandler();
		
		/// <summary>
		/// Event is triggered, when a task finished sucessfully
		/// </summary>
		public event CalculationQueueEventHandler CalculationCompleted;
		/// <summary>
		/// Event is triggered, when a task failed
		/// </summary>
		public event CalculationQueueEventHandler CalculationFailed;
		
		/// <summary>
		/// Event is triggered, when the queue changed 
		/// like a new task was added or 
		/// the status of a task changed
		/// </summary>
		public event CalculationQueueGeneralEventHandler CalculationQueueChanged;

		private readonly Queue<CalculationTask> _queue = new Queue<CalculationTask>();
		private readonly System.ComponentModel.BackgroundWorker _worker = new System.ComponentModel.BackgroundWorker();
		private System.ComponentModel.DoWorkEventHandler _doWork;

		/// <summary>
		/// callback function, when calculation in background
		/// thread finished
		/// </summary>
		public CalculationQueue()
		{
			_worker.RunWorkerCompleted += (s, args) =>
					{
						var myTask = args.Result as CalculationTask;
						if (myTask != null)
						{
							if (myTask.ErrorMessage != null)
							{
								CalculationFailed(myTask);
							}
							else
							{
								CalculationCompleted(myTask);
							}
							CalculationQueueChanged();
						}

						//Execute next task if available
						StartCranking();
					};
		}

		/// <summary>
		/// Enqueue all settings for locations and create a CalculationTask for each
		/// </summary>
		/// <param name="myLocations"></param>
		/// <param name="settings"></param>
		public void EnqueueList(IEnumerable<Location> myLocations, DataSettings settings)
		{
			foreach (var myLocation in myLocations)
			{
				myLocation.Data.IsCalculated = false;
				var myCalculationTask = new CalculationTask(myLocation, settings);
				_queue.Enqueue(myCalculationTask);
			}
		}
		
		/// <summary>
		/// Clear the queue, no calculation is resumed
		/// </summary>
		public void EmptyQueue()
		{
			//Set all task to cancel, so they won't be resumed
			//If task is already done, simply ignore it
			foreach (CalculationTask task in _queue)
			{
				if (task != null && task.State != CalculationTaskState.Done)
				{
					task.State = CalculationTaskState.Canceled;
				}
			}

			CalculationQueueChanged();
		}

		public bool IsCalculating() 
		{
			return _queue.Any(myTask => myTask != null 
				&& (myTask.State == CalculationTaskState.Calculating
				|| myTask.State == CalculationTaskState.New));
		}

		/// <summary>
		/// Get the next calculation task
		/// </summary>
		/// <returns></returns>
		public CalculationTask FetchNextTask()
		{
			return _queue.First(myTask => myTask != null && myTask.State == CalculationTaskState.New);		
		}

		/// <summary>
		/// Is a pending calculation task available
		/// </summary>
		/// <returns></returns>
		private bool HasPendingTasks()
		{
			return _queue.Any(myTask => myTask != null && myTask.State == CalculationTaskState.New);
		}

		/// <summary>
		/// Claculate the next CalculationTask if existing in a background thread.
		/// </summary>
		public void StartCranking()
		{
			if (!HasPendingTasks())
			{
				return;
			}

			var currentTask = FetchNextTask();

			//get location
			App app = (App)Application.Current;
			var myLocation = app.State.FindLocation(currentTask.LocationID);

			//get the user defined formats for this calculation
			var allCustomFormatsParameters = app.State.CustomFormatsParameters;

			//get the list of aeronet stations
			var aeronetStations = app.State.AeronetStations;

			var multipleLocationsInQueue = app.State.SelectedLocations.Count > 1;

			// One task at a time: the handler of the previous task is replaced, not added to
			_worker.DoWork -= _doWork;
			_doWork = (s, args) =>
				{
					// do work on the task if its new
					if (currentTask.State == CalculationTaskState.New)
					{
						//start calc
						currentTask.State = CalculationTaskState.Calculating;
						try
						{
							Dlllayer.Calculate(myLocation, currentTask.Settings, multipleLocationsInQueue, allCustomFormatsParameters, aeronetStations);
							myLocation.Data.IsCalculated = true;
						}
						catch (Exception ex)
						{
							Logger.Exception(ex);
							currentTask.ErrorMessage = ex.Message;
						}
						finally
						{
							//Always set state done, the result is recognized by the ErrorMsg
							currentTask.State = CalculationTaskState.Done;
						}
					}
					//Hack to transfer result
					args.Result = currentTask;
				};
			_worker.DoWork += _doWork;

			if (!_worker.IsBusy)
			{
				_worker.RunWorkerAsync();
			}
		}

		/// <summary>
		/// Cancel all pending calculations
		/// </summary>
		public void Abort()
		{
			EmptyQueue();
		}
	}
}

using System;
using System.Collections.Generic;
using System.IO;
using Evmetix.Live.PenAccess.Client;
using Evmetix.Live.PenAccess.Common;
using Evmetix.LogInterface;
using CommonLogging;

namespace penDirectorLogic
{
	public class   usbSynchronizationJob : penDirectorJob
	{
		private TransactionsPenDirectorTrans _transactionReport;

		private IPen _pen;
		// List of processing tasks that are executed when transferring the data
		private List<penDirectorTask> _tasks;
		private string _penSerial = "";		
		private int _currentProgressVal;
		private int _currentInterval;
		private JobStateInfo _currentJobStateInfo;

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="pen"></param>
		/// <param name="tasks"></param>
		/// <param name="visualisator"></param>
		internal usbSynchronizationJob(IPen pen, List<penDirectorTask> tasks, IJobVisual visualisator)
			: base(visualisator)
		{			
			_pen = pen;
			_tasks = tasks;

			_currentJobStateInfo = new JobStateInfo(JobStateEnum.DownloadingDataFromPen, "");
		}

		internal override bool Prepare(ILogger logger)
		{
			base.Prepare(logger);

			_tasks.Add(new PenNotificationTask(logger));

			_jobTransaction = _transactionReport = new TransactionsPenDirectorTrans();
						
			try
			{
				_penSerial = _pen.GetId();
			}
			catch { }

			if (_visualisator != null)
			{
				_visualisator.JobStarted(_penSerial);
			}

			return true;
		}

		internal IPenData[] GetLivescribeStrokes(IPen pen)
		{
			List<IPenData> allStrokes = new List<IPenData>();
			Evmetix.Live.PenAccess.Client.PageAddress[] pages = _pen.PenStrokesPages.GetPageList();
			List<Evmetix.Live.PenAccess.Client.PageAddress> errorPages = new List<Evmetix.Live.PenAccess.Client.PageAddress>();
			PenException licenseException = null;

			foreach (Evmetix.Live.PenAccess.Client.PageAddress page in pages)
			{
				try
				{
					allStrokes.AddRange(_pen.PenStrokesPages.GetStrokes(new Evmetix.Live.PenAccess.Client.PageAddress[] { page }));
				}
				catch (PenException exception)
				{
					if (exception.ErrorCode == PEN_ERROR.LicenseRequired)
					{
						licenseException = exception;
						errorPages.Add(page);
						continue;
					}
					throw;
				}
			}

			if (errorPages.Count > 0)
			{
				switch (_visualisator.JobInterrupt(InterruptReason.NoLicense, _pen))
				{
					case InterupResult.Cancel:
						throw licenseException;
					case InterupResult.LicenseAdded:
						// try again
						allStrokes.AddRange(pen.PenStrokesPages.GetStrokes(errorPages.ToArray()));
						break;
					case InterupResult.RemoveLicensedStrokes: // remove licensed strokes
						pen.PenStrokesPages.RemovePage(errorPages.ToArray());
						break;
				}
			}

			return allStrokes.ToArray();
		}

        ///<summary>
        ///Sets the time in pen, may fail so surround with try-catch. Do not call simply when penOperation() has been called as some pen types cannot set time while in operation (let it finnish firstLivescribe in particular)
        ///</summary>
		private void TryToSetTimeAfter()
		{
			if ((int)penDirectorSettings.Instance.GetProperty("SetTimeBeforeSync") == (int)PenManager.SetTimeTypeEnum.After)
			{
				PenManager.AdjustPenTime(_pen);
			}
		}


		// Download pen data to a buffer, execute all tasks by appending them to a transaction
		/// <summary>
		/// Perform the actual work
		/// </summary>
		internal override void DoWork()
		{
			bool noData = true;
			bool needsClear = false;
			IPenData[] strokes = null;
			try
			{
				_transactionReport.Common.PenId = Utils.GetPenIdPlusPenOwner(_pen);
				_transactionReport.Common.Connection = Utils.GetPenConnectionType(_pen);
				_pen.Progress += PenDataReadProgressHandler;
				LocalStrokes localStrokes = PenManager.Instance.LocalStrokes.GetLocalStrokes(_penSerial);		
				try
				{
					if (_pen as IPenMemory != null)
					{
						needsClear = ((_pen as IPenMemory).GetUsedMemory() > 0 || (localStrokes != null && localStrokes.HasStrokes));
					}
				}
				catch (Exception exception)
				{
					_transactionReport.Common.Status = StatusType.FAILED;
					_logger.error("Failed to get pen memory information", exception);
					return;
				}
				finally
				{
					if (needsClear)
					{
						noData = false;
					}
				}
				// Neither the pen nor the local storage holds any data
				if (noData)
				{
					_transactionReport.Common.Status = StatusType.NODATA;
					return;
				}

				// PROGRESS UPDATE, _currentProgressVal = 0% / 50%, appr.duration = 50 percentages
				_currentInterval = 50;
				_currentJobStateInfo.CurrentState = JobStateEnum.DownloadingDataFromPen;

				// Process depending on the pen type
				if (_pen.GetPenType() != PenType.Livescribe)
				{
					if (_pen is IPenStrokes)
					{
						strokes = (_pen as IPenStrokes).GetStrokes();
					}
				}
				else
				{
					strokes = GetLivescribeStrokes(_pen);
				}

				StrokesConverter convertor = new StrokesConverter(_logger);
				convertor.PenBrand = _pen.GetPenType().ToString();
				try
				{// Try to set brand if the pen has that property
					if ((_pen as IPenProperties != null) && (_pen as IPenProperties).HasProperty(PropertyID.BRAND))
					{
						convertor.PenBrand = (_pen as IPenProperties).GetProperty(PropertyID.BRAND) as string;
					}
				}
				catch { }

				// Convert to pgc11 format
				List<IPenData> allData = convertor.ConvertToPgc11(strokes);

				if (localStrokes != null && localStrokes.HasStrokes)
				{
					allData.Add(new Pgc11StrokeData(localStrokes.RawData , new Evmetix.Live.PenAccess.Client.PageAddress[] { Evmetix.Live.PenAccess.Client.PageAddress.AllRegularAddress }));
				}

				// PROGRESS UPDATE, _currentProgressVal = 50% / 70%, 
				// Here we are processing the data, different for each task

				_currentInterval = 20;
				bool succeeded = false;
				int j = 0;
				int jRange = _tasks.Count - 1;
				_currentJobStateInfo.CurrentState = JobStateEnum.ProcessingConfiguration;
				List<string> localHandledPages = new List<string>();
				bool postSucceeded = true;
				foreach (penDirectorTask task in _tasks)
				{
					task.PenSerial = _penSerial;
					bool taskSucceeded = false;
					if (j == jRange)
					{
						// The last task notifies the subscribers
						_currentInterval = 30;
						_currentProgressVal = 70;
						_currentJobStateInfo.CurrentState = JobStateEnum.NotifyingSubscribers;
					}
					else
					{
						_currentInterval = 20 / jRange;
						_currentProgressVal = 50 + (int) (((float) j / (float) jRange) * 20);

						ConfigurationTask conf = (ConfigurationTask) task;
						if (conf != null)
						{
							_currentJobStateInfo.StateParam = conf.ConfigurationName;
						}
					}
					if (_visualisator != null)
					{
						_visualisator.JobProgressing(_currentProgressVal, _currentJobStateInfo);
					}

					try
					{
						if (task.FilterData(allData.ToArray()))
						{
							taskSucceeded = succeeded = true;								
							task.Execute();

							// Copy any pages that the task has processed so far
							localHandledPages.AddRange (task.HandledAddresses);
						}
					}
					catch (Exception exception) // failed to parse task
					{
						_logger.error("Error when extracting data", exception);
						_transactionReport.Common.Status = StatusType.FAILED;
					}
					finally
					{
						if (taskSucceeded)
						{
							task.UpdateReport(_transactionReport);
						}
						
						// Get the status of the task
						PenDataConfigurationTask penDataTask = task as PenDataConfigurationTask;
						if (penDataTask != null)
						{
							postSucceeded &= penDataTask.PostSucceeded();
						}
					}
					j++;
				}

				if (_transactionReport.Common.Status == StatusType.FAILED)
				{
					return;
				}
				
				if (!succeeded)
				{
					// different from above cases
					_transactionReport.Common.Status = StatusType.NODATA;
					return;
				}

				// Remove pages.
				j = 0;
				jRange = localHandledPages.Count;
				_currentJobStateInfo.CurrentState = JobStateEnum.Completing;
				if ((localHandledPages.Count > 0) && (bool) penDirectorSettings.Instance.GetProperty("DeleteDataFromPen"))
				{
					if ((postSucceeded)
						|| (postSucceeded == false && (bool)penDirectorSettings.Instance.GetProperty("StoreToPcIfPostFailed")))
					{
						IPenStrokesPages StrokePages = _pen as IPenStrokesPages;
						if (StrokePages != null)
						{
							// Pen supports removing pages, use it instead of RemoveStrokes() to preserve location information among all modules.
							foreach (String page in localHandledPages)
							{
								// PROGRESS UPDATE, _currentProgressVal = 130% / 140%, duration = 10 percentages
								_currentProgressVal = 130 + (int) (((float) j / (float) jRange) * 10f);

								try
								{
									StrokePages.RemovePage(new Evmetix.Live.PenAccess.Client.PageAddress[] { new Evmetix.Live.PenAccess.Client.PageAddress(page) });
								}
								catch (Exception ex)
								{
									_logger.error(String.Format("Failed to clear page data, address {0}", page), ex);
								}
								j++;
							}
						}
						else
						{
							// If we're here, we are executing data from buffers, i.e. with the stick. 
							// Update local strokes, excluding pages we've succeeded to "report" (with API or web).
							try
							{
								UpdateLocalStrokes(allData, localHandledPages);
								// Fully clear the buffer
								IPenStrokes PenStrokes = _pen as IPenStrokes;
								if (PenStrokes != null)
								{
									PenStrokes.RemoveStrokes();
								}
							}
							catch (Exception ex)
							{
								_logger.error(String.Format("Failed to remove strokes."), ex);
							}
						}
					}
				}
				if (_visualisator != null)
				{
					_visualisator.JobProgressing(100, _currentJobStateInfo);
				}

			}
			catch (Exception ex)
			{
				_transactionReport.Common.Status = StatusType.FAILED;
				_logger.error("Usb synchronization failed", ex);
			}
			finally
			{
			
				TryToSetTimeAfter();
				_pen.Progress -= PenDataReadProgressHandler;
				if (strokes != null)
				{
					foreach (IDisposable stroke in strokes)
					{
						stroke.Dispose();
					}
				}
			}
		}

        private void UpdateLocalStrokes(List<IPenData> allData, List<String> processedPages)
        {
            List<byte[]> allRawData = new List<byte[]> ();

            foreach (IPenData penData in allData)
            {
                if (penData.GetDataType() == PenDataType.PEN_DATA_T)
                {
                    // There should be only 1 PEN_DATA_T
                    using (MemoryStream strm = new MemoryStream()) // Need the extract functionality
                    {
                        Stream str = penData.GetAsStream();
                        str.Position = 0;
                        str.CopyTo(strm);

                        PenDataWrapper pdw = new PenDataWrapper(strm.ToArray());
                        string[] penDataPages = pdw.PagesToExtract();

                        List<String> pagesToExtract = new List<string>();
                        foreach (String page in penDataPages)
                        {
                            if (processedPages.Contains(page) == false)
                            {
                                pagesToExtract.Add(page);
                            }
                        }

                        if (pagesToExtract.Count > 0)
                        {
                            try
                            {
                                byte[] selectedPages = pdw.Extract (pagesToExtract.ToArray());
                                allRawData.Add (selectedPages);
                            }
                            catch (Exception ex)
                            {
                                _logger.error(String.Format("usbSynchronizationJob.UpdateLocalStrokes failed to extract data."), ex);
                                // Rethrown so that the local strokes and the pen buffer are kept.
                                throw;
                            }
                        }
                    }
                }
            }

            LocalStrokes localStrokes = PenManager.Instance.LocalStrokes.CreateLocalStrokes(_penSerial);	// Clear
            
            if ( allRawData.Count > 0 )
            {
                foreach (byte[] bytes in allRawData )
                {
                    localStrokes.AddStrokes (bytes);
                }
            }
            PenManager.Instance.LocalStrokes.SaveToDisk();
        }


		internal  override void Finish(TransactionManager transactionLog)
		{
			_transactionReport.DeduceStatus();

			transactionLog.AddTransaction(_transactionReport);

			if (_visualisator != null)
			{
				_visualisator.JobCompleted(_transactionReport);
			}
		}

		public override int CompareTo(object obj)
		{
			usbSynchronizationJob compareTo = obj as usbSynchronizationJob;
			if (compareTo == null)
			{
				return -1;
			}

			// If the jobs refer to the same API object they are the same
			if (compareTo._pen != _pen)
			{
				return -1;
			}

			return 0;
		}

		internal override string GetName()
		{
			return JobRouter.RegularJobCategory;
		}

		private void PenDataReadProgressHandler(IPen pen, int percentage)
		{
			if (_visualisator != null)
			{
				_visualisator.JobProgressing((int) (_currentProgressVal + (((float) percentage) / 100) * _currentInterval), _currentJobStateInfo);
			}
		}
	}
}

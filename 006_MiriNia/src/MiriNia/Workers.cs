/*
 * Runs background polling loops that drain three pending-request caches held by FunctionsAddin,
 * send each request and push finished results to the waiting observer. Each loop walks its cache
 * with a moving offset. It takes and removes one entry under a lock on the cache object and runs
 * the request outside the lock. Each delivered result bumps NbQueriesPerSecond, which
 * UpdateNbQueriesPerSecond reports to the load indicator once a second and then resets. The loops
 * stop when FunctionsAddin.exit_pgm is set or their thread is aborted.
 */
using Lantetix.Excel.Common;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.NetworkInformation;
using System.Threading;
using ExcelDna.Integration;
using static Lantetix.Excel.Functions.Constants;
using Lantetix.Excel.Functions.Utils;
using Lantetix.Excel.Functions;
using Lantetix.Excel.Common.Utils;
using WelnoFen;
using Lantetix.Excel.Common.Business;
using log4net;

namespace MiriNia
{
	public static class Workers
	{
		public static void MainTask()
		{
			// Offset -1 marks the end of a sweep: the increment below brings it to 0 and triggers
			// the 500 ms pause. So the loop sleeps only between sweeps or while the cache is
			// empty.
			int offset = 0;
			CacheItem cacheItem = null;
			while (!FunctionsAddin.exit_pgm)
			{
				try
				{
					if (offset > FunctionsAddin.cacheInfGet.InfGetPendingCache.Count)
						offset = -1;
					if (FunctionsAddin.cacheInfGet.InfGetPendingCache.Count == 0)
						offset = -1;
					if (offset >= 0)
					{
						try
						{
							lock (FunctionsAddin.cacheInfGet)
							{
								// Rechecked inside the lock because the count checks above run
								// unlocked. Example with three entries: offset 0 takes one (count
								// 2) and offset 1 takes another (count 1). Offset 2 then exceeds
								// the count, so the offset resets and the loop sleeps before
								// taking the last one at offset 0.
								if (offset < FunctionsAddin.cacheInfGet.InfGetPendingCache.Count)
								{
									String key = FunctionsAddin.cacheInfGet.InfGetPendingCache.ElementAt(offset).Key;
									cacheItem = FunctionsAddin.cacheInfGet.InfGetPendingCache.ElementAt(offset).Value;
									FunctionsAddin.cacheInfGet.InfGetPendingCache.Remove(key);
								}
							}
						}
						catch (Exception e)
						{
							ServerService.sendCrashReport(e);
						}
						// Only INIT items are sent; marking them PENDING and stamping the time
						// first records when the request went out.
						if ((cacheItem != null) && (cacheItem.Status == CacheItemStatus.INIT))
						{
							cacheItem.Status = CacheItemStatus.PENDING;
							cacheItem.LastRequestTime = DateTime.Now;
							try
							{
								cacheItem.RequestData();
								// "#GETTINGDATA" means the answer is not ready, so nothing is
								// pushed. The item has already left the pending cache, so this
								// loop does not pick it up again.
								if (cacheItem.Result.ToString() != "#GETTINGDATA")
								{
									cacheItem.Observer.OnNext(cacheItem.Result);
									Interlocked.Add(ref NbQueriesPerSecond, 1);
								}
								else
								{
									cacheItem.Status = CacheItemStatus.PENDING;
								}
							}
							catch (Exception e)
							{
								ServerService.sendCrashReport(e);
							}
						}
					}
					offset++;
					if (offset <= 0)
					{
						Thread.Sleep(500);
					}
				}
				catch (ThreadAbortException ex)
				{
					break;
				}
			}
		}

		/// <summary>
		/// Same sweep as MainTask, run over the code-conversion cache.
		/// </summary>
		public static void CodeConvertTask()
		{
			int offset = 0;
			CacheItem cacheItem = null;
			while (!FunctionsAddin.exit_pgm)
			{
				try
				{
					if (offset > FunctionsAddin.cacheCodeConvert.PendingCache.Count)
						offset = -1;
					if (FunctionsAddin.cacheCodeConvert.PendingCache.Count == 0)
						offset = -1;
					if (offset >= 0)
					{
						try
						{
							lock (FunctionsAddin.cacheCodeConvert)
							{
								if (offset < FunctionsAddin.cacheCodeConvert.PendingCache.Count)
								{
									String key = FunctionsAddin.cacheCodeConvert.PendingCache.ElementAt(offset).Key;
									cacheItem = FunctionsAddin.cacheCodeConvert.PendingCache.ElementAt(offset).Value;
									FunctionsAddin.cacheCodeConvert.PendingCache.Remove(key);
								}
							}
						}
						catch (Exception e)
						{
							ServerService.sendCrashReport(e);
						}
						if ((cacheItem != null) && (cacheItem.Status == CacheItemStatus.INIT))
						{
							cacheItem.Status = CacheItemStatus.PENDING;
							cacheItem.LastRequestTime = DateTime.Now;
							try
							{
								cacheItem.RequestData();
								if (cacheItem.Result.ToString() != "#GETTINGDATA")
								{
									cacheItem.Observer.OnNext(cacheItem.Result);
									Interlocked.Add(ref NbQueriesPerSecond, 1);
								}
								else
								{
									cacheItem.Status = CacheItemStatus.PENDING;
								}
							}
							catch (Exception e)
							{
								ServerService.sendCrashReport(e);
							}
						}
					}
					offset++;
					if (offset <= 0)
					{
						Thread.Sleep(500);
					}
				}
				catch (ThreadAbortException ex)
				{
					break;
				}
			}
		}

		public static void MatrixTask()
		{
			int offset = 0;
			CacheItem cacheItem = null;
			// Declared outside the loop because the item is written back under this key at the end
			// of the pass.
			String key = "";
			while (!FunctionsAddin.exit_pgm)
			{
				try
				{
					if (offset > FunctionsAddin.cacheInfArrays.InfGetMatrixPendingCache.Count)
						offset = -1;
					if (FunctionsAddin.cacheInfArrays.InfGetMatrixPendingCache.Count == 0)
						offset = -1;
					if (offset >= 0)
					{
						try
						{
							lock (FunctionsAddin.cacheInfArrays)
							{
								if (offset < FunctionsAddin.cacheInfArrays.InfGetMatrixPendingCache.Count)
								{
									cacheItem = FunctionsAddin.cacheInfArrays.InfGetMatrixPendingCache.ElementAt(offset).Value;
									key = FunctionsAddin.cacheInfArrays.InfGetMatrixPendingCache.ElementAt(offset).Key;
									FunctionsAddin.cacheInfArrays.InfGetMatrixPendingCache.Remove(key);
								}
							}
						}
						catch (Exception e)
						{
							ServerService.sendCrashReport(e);
						}
						if (cacheItem != null && ((cacheItem.Status == CacheItemStatus.INIT)))
						{
							cacheItem.LastRequestTime = DateTime.Now;
							// Requests from IDP callers fail at once when the IDP manager is
							// inactive: the error, with the socket status, goes to the observer
							// and the item is dropped. continue skips the offset increment, so the
							// next pass reads the same offset, which now holds the following
							// entry.
							if (Constants.isUsingIDP(cacheItem.CallerFunctionId) && FunctionsAddin.IsActiveIdpManager() == false)
							{
								cacheItem.Result = "#Err - IDP Server not active"
								+ " - " + SocketClient.Status.ToString();
								cacheItem.Observer.OnNext(cacheItem.Result);
								cacheItem = null;
								continue;
							}
							cacheItem.Status = CacheItemStatus.PENDING;
							cacheItem.RequestData();
							// Besides "#GETTINGDATA", a null result and "#SENDING_DATA" also count
							// as not ready and keep the item PENDING.
							if (cacheItem.Result != null && cacheItem.Result.ToString() != "#GETTINGDATA" && cacheItem.Result.ToString() != "#SENDING_DATA")
							{
								cacheItem.Status = CacheItemStatus.RECEIVED;
								cacheItem.Observer.OnNext(cacheItem.Result);
								Interlocked.Add(ref NbQueriesPerSecond, 1);
							}
							else
							{
								cacheItem.Status = CacheItemStatus.PENDING;
							}
						}
						else
						{
							if (cacheItem != null && cacheItem.Status == CacheItemStatus.PENDING && cacheItem.CallerFunctionId != CacheItemCaller.INFCONTRIBUTE)
							{ 
								// A PENDING item that is not from INFCONTRIBUTE and has had no
								// answer for 15 seconds goes back to INIT, so a later pass sends
								// it again.
								if ((DateTime.Now - cacheItem.LastRequestTime).TotalSeconds > 15)
								{
									cacheItem.Status = CacheItemStatus.INIT;
								}
							}
						}
						// Unlike the other loops, this one puts every item that is not TERMINATED
						// back into the pending cache, so matrix requests keep circulating until
						// terminated.
						if (cacheItem != null && cacheItem.Status != CacheItemStatus.TERMINATED)
						{
							lock (FunctionsAddin.cacheInfArrays)
							{
								FunctionsAddin.cacheInfArrays.InfGetMatrixPendingCache[key] = cacheItem;
							}
						}
					}
					offset++;
					if (offset <= 0)
					{
						Thread.Sleep(500);
					}
				}
				catch (ThreadAbortException ex)
				{
					break;
				}
			}
		}

		/// <summary>
		/// Incremented atomically by the worker loops, then read and reset by
		/// UpdateNbQueriesPerSecond.
		/// </summary>
		public static int NbQueriesPerSecond = 0;
		public static void UpdateNbQueriesPerSecond()
		{
			// Runs only while an indicator exists; once FunctionsAddin.indicator is null the loop
			// ends.
			while (!FunctionsAddin.exit_pgm && FunctionsAddin.indicator != null)
			{
				FunctionsAddin.indicator.lastPending = NbQueriesPerSecond;
				// Resets the counter for the next one-second window by atomically adding the
				// negation of the value just reported.
				Interlocked.Add(ref NbQueriesPerSecond, -NbQueriesPerSecond);
				if (RegEfFull.GetDisplayLoadIndicator())
					FunctionsAddin.displayLoader();
				Thread.Sleep(1000);
			}
		}

		/// <summary>
		/// Works only when the pending cache is empty. It scans every cached value and re-queues,
		/// under its existing key, each one whose status is below 3 and whose last request is over
		/// 30 seconds old, setting it back to INIT.
		/// </summary>
		private static void SearchOrphean()
		{
		   var oldDict = FunctionsAddin.cacheInfGet.InfGetPendingCache;            
			var value = FunctionsAddin.cacheInfGet.InfGetCacheValues;
			if(oldDict.Count != 0) return;

			foreach (var item in value)
			{
				if((int)item.Value.Status < 3)
				{
				   if ((DateTime.Now - item.Value.LastRequestTime).TotalSeconds > 30)
					{
						item.Value.Status = CacheItemStatus.INIT;
						oldDict[item.Key] = item.Value;
					}
				}
			}
		}
	}
}

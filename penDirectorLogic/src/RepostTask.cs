/*
 * Sends one stored PGC file again and records the result in a transaction report. Repost builds a
 * fresh report, reads the file, fills in the pen ID and owner where they can be read, and posts
 * the data with any files from a matching .bin folder. The file is deleted only after a successful
 * post. Tasks compare equal by file path.
 */
using System;
using System.IO;
using Evmetix.Util;
using Evmetix.LogInterface;

namespace penDirectorLogic
{
    public class RepostTask : IComparable
    {
		private string _FilePath;

		private RepostTransactionType _report;
		private penDirectorConfiguration _configuration;
		private ILogger _logger;

		public RepostTask(string FilePath, penDirectorConfiguration Configuration, ILogger logger)
		{
            _configuration = Configuration;
            _FilePath = FilePath;
			_logger = logger;
        }

		/// <summary>
		/// Looks for a folder named after the file plus ".bin", for example "a.pgc" gives
		/// "a.pgc.bin", and returns the files in it; a missing folder or a listing error gives
		/// null.
		/// </summary>
		private string[] FindBinaryFiles(string fileName)
		{
			string path = fileName + ".bin";
            if (Directory.Exists(path))
            {
				try
				{
					string[] files = Directory.GetFiles(path);
					return files;
				}
				catch (Exception)
				{
				}
            }
            return null;
        }

		public void Repost()
		{
			try
			{
                // Each call replaces the previous report, so Report always shows the latest
                // attempt.
                _report = new RepostTransactionType();
                _report.Common = new PenMeta();
                _report.Pgc = new pgc();
                _report.Pgc.FileName = _FilePath;
                _report.Pgc.PGCCreationStatus = StatusType.NA;
                // The type is set from Utils.IsEncrypted, which looks at the file itself.
                _report.Pgc.Type = (Utils.IsEncrypted(_FilePath) ? PGCTypes.ENCRYPTED : PGCTypes.STANDARD);

                // Determine the pen ID
                byte[] data = Utils.ReadFile( _FilePath );
                // A pen ID that cannot be read leaves PenId unset and does not stop the post.
                try
                {
                    PenDataWrapper wrapper = new PenDataWrapper(data);

                    //penId
                    string penId = wrapper.GetPenSerial();

                    //owner
                    string penOwner = "";
                    // The owner is optional; if it cannot be read, an empty owner is combined with
                    // the pen ID.
                    try
                    {
                        penOwner = wrapper.GetPenOwner();
                    }
                    catch { }

                    //combined
                    _report.Common.PenId = Utils.FormatPenIdPlusPenOwner(penId, penOwner);

                }
                catch { }

                string[] binaryFiles = FindBinaryFiles(_FilePath);
				// The raw file bytes and any .bin files go to the poster taken from the
				// configuration.
				if (_configuration.TransferData.GetPoster().PostData(data, binaryFiles))
				{
					_report.Pgc.PGCPostStatus = StatusType.SUCCESS;
                    try
					{
					    File.Delete(_FilePath);
					}
					catch (Exception ex)
				    {
                        // A failed delete is only logged; the report still says success, and the
                        // file stays on disk.
                        _logger.error("Failed to delete file", ex);
				    }
                    _report.Common.Status = StatusType.SUCCESS;

				}
				else
				{
                    _report.Pgc.PGCPostStatus = StatusType.FAILED;
					_report.Common.Status = StatusType.FAILED;
                }

			}
			catch (Exception ex)
			{
				// An error while reading or posting marks both statuses as failed.
				_report.Pgc.PGCPostStatus = StatusType.FAILED;
                _report.Common.Status = StatusType.FAILED;
                _logger.error("Failed to repost file", ex);
			}
		}

        public string FilePath
        {
            get { return _FilePath; }
            // A new path is used from the next Repost call.
            set { _FilePath = value; }
        }


        public RepostTransactionType Report
        {
            get { return _report; }
        }

		/// <summary>
		/// Returns 0 only when both tasks have the same file path string; every other object gives
		/// -1.
		/// </summary>
		public int CompareTo(object obj)
		{
			RepostTask task = obj as RepostTask;

			if ( task == null )
			{
				return -1;
			}
			if (_FilePath != task._FilePath)
			{
				return -1;
			}
			return 0;
		}
    }
}

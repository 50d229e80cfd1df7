/*
 * Downloads a URL to a file in 1 KB blocks and reports progress through events. Download takes the
 * file name from the response's content-disposition header when one is given, in the directory of
 * the preset filename. Percent, rate, bytes so far and seconds left come from a sliding-window
 * statistics object, and EndThread is raised at the end whether or not the download succeeded.
 * Callers set url and filename first and check the exception field when EndThread fires.
 */
namespace Evdavik.Diagnostic
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Threading;
	using System.Net;
	using System.Windows.Forms;
	using System.Linq;

	internal class WorkerThreadHandler
	{
		/// <summary>
		/// Estimates transfer rate over a window of at most ten position/time samples, starting
		/// from a (0, 0) sample.
		/// </summary>
		public class statistics
		{
			protected class stat
			{
				public long position, ticks;
				public stat(long pos, long ticks)
				{
					position = pos; this.ticks = ticks;
				}
			}
			protected List<stat> list;
			protected DateTime start;
			protected long bps, filelength;
			protected int m_secondsleft;
			
			public statistics(long filelength)
			{
				list = new List<stat>();
				list.Add(new stat(0, 0));
				start = DateTime.Now;
				this.filelength = filelength;
			}
			/// <summary>
			/// Example: samples from position 0 at 0 s to 3,000,000 at 3 s give 3 whole seconds and
			/// bps 1,000,000. With filelength 10,000,000 and filepos 3,000,000 that leaves 7
			/// seconds. A window under one second truncates to 0, so bps keeps its previous value
			/// and SecondsLeft is 0.
			/// </summary>
			public void Advance(long filepos)
			{
				list.Add(new stat(filepos, DateTime.Now.Subtract(start).Ticks));
				if (list.Count>10)
					list.RemoveAt(0);
				m_secondsleft = 0;
				long ticks = (list.Last().ticks - list[0].ticks) / TimeSpan.TicksPerSecond;
				if (ticks>0)
				{
					bps = (list.Last().position - list[0].position) /ticks;
					if (bps>0)
						m_secondsleft = (int)((filelength-filepos)/bps);
				}
			}
			public long BytesPerSecond {get {return bps;}}
			public int SecondsLeft { get {return this.m_secondsleft;}}
	    }

		public string url;
		public FileInfo filename;
		public long filelength;
		public Exception exception;
		public delegate void TickHandler(int percent, int bps, long len, int secondsleft);
		public event TickHandler  Tick;

		public delegate void EndThreadHandler();
		public event  EndThreadHandler EndThread;

		/// <summary>
		/// Runs on the calling thread, so Tick and EndThread handlers run there too; handlers that
		/// touch WinForms controls from a worker thread must marshal to the UI thread.
		/// </summary>
		public void Download()
		{
			
			try
			{
				WebClient myClient=new WebClient();
				System.IO.Stream stream=myClient.OpenRead(url);
				FileStream fileStream;
				try
				{
				
				var disposition = string.Empty;
				disposition = myClient.ResponseHeaders["content-disposition"];
				if (!String.IsNullOrEmpty(disposition))
				{
					var index = disposition.IndexOf("filename=");
					if (index>=0)
					{
						// GetFileName keeps only the last path part of the server-supplied name,
						// so the file stays in the caller's chosen directory.
						var name = Path.GetFileName(disposition.Substring(index+"filename=".Length).Trim().Trim('"'));
						filename = new FileInfo(Path.Combine(Path.GetDirectoryName(filename.FullName),name));
					}
				}

				fileStream=new FileStream(filename.FullName, FileMode.Create, FileAccess.Write);
				}
				catch
				{
					// The outer finally that closes these is not yet in effect here, so they are
					// released before the exception propagates.
					stream.Close();
					myClient.Dispose();
					throw;
				}
				// A missing or unparsable length leaves filelength 0, and each Tick then reports 0
				// percent.
				Int64.TryParse(myClient.ResponseHeaders["content-length"], out filelength);
				int	iRead;
				int	iFileLen = 0;
				DateTime lastTick=DateTime.Now;
				//	read the bytes from stream and write them to file
				byte[] lenBytes=new byte[1024];
				double lastTime = 0;
				var stat = new statistics(filelength);
				try
				{
					do
					{
						//	read block of bytes from stream
						iRead = stream.Read(lenBytes,0,1024); 
						//	if bytes are read
						if (iRead>0)
						{
							//	check elapsed time, enough to show progressbar?
							var curTime=DateTime.Now.Subtract(lastTick).TotalSeconds;
							// A tick fires when the seconds elapsed since lastTick have grown
							// since the previous block.
							if (lastTime<curTime) //	yes
							{
								// The position passed is the byte count before this block is
								// added. Percent is computed in long arithmetic, so 512,000 of
								// 2,048,000 gives 25.
								stat.Advance(iFileLen);
								if (Tick!=null)
									Tick((filelength==0?0:(int)((long)iFileLen*100/filelength)), 
										(int)stat.BytesPerSecond, iFileLen, stat.SecondsLeft);													
							}
							lastTime=curTime;
							
							//	write bytes to filestream
							fileStream.Write(lenBytes,0,iRead); 
						}
						// A read of 0 marks the end of the stream and ends the loop.
						iFileLen += iRead;

					} while (iRead > 0);
				}
				finally
				{
					stream.Close();
					fileStream.Close();
					myClient.Dispose();
				}
			
			}
			catch (ThreadAbortException ex)
			{
				// The failure is stored for the EndThread handler; this case shows no message box.
				this.exception=ex;
			}
			catch (UnauthorizedAccessException ex)	
			{
				MessageBox.Show(ex.Message);
				this.exception=ex;
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message);
				this.exception=ex;
			}
			
			// Raised on success and on every caught failure, so handlers must check the exception
			// field to tell them apart.
			if (EndThread!=null)
				EndThread();
		}
	}
}

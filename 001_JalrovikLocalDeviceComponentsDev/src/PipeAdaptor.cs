using Microsoft.Win32.SafeHandles;
using System;
using System.IO;
using System.Security;
using System.Text;
using System.Threading;

/**
 * \file PipeAdaptor.cs
 * Klasa obslugujaca namedpipe drukarki
 */

namespace Jalrovik.LocalDeviceComponents.DeviceAccessor {

	/// <summary>
	/// Adaptor that opens a port through the control pipe, then moves to the data pipe named in the
	/// reply; one read thread runs per connected pipe.
	/// </summary>
	public class PipeAdaptor : BaseAdaptor {

		#region Constants

		/// <summary>
		/// <para>The name of the system pipe.</para>
		/// </summary>
		public const string CONTROL_PIPE_NAME = @"\\.\pipe\kds\language_monitor";

		/// <summary>
		/// Size of both the FileStream buffer and each read; a read that fills it exactly is
		/// treated as truncated and gets joined with the next one.
		/// </summary>
		private const int BUFFER_SIZE = 12288;

		#endregion

		#region Fields

		private string pipeName;
		private SafeFileHandle handle;
		private Thread readThread;
		private FileStream stream;
		private readonly object initializationTimer = new object();
		private readonly object writeLocker = new object();
		private readonly object readLocker = new object();
		private bool pipeSwitched;
		/// <summary>
		/// Text gathered over truncated reads; it is cleared once a complete reply has been
		/// dispatched and whenever the read thread ends.
		/// </summary>
		private string partialResponse = "";

		#endregion

		#region Constructor(s)

		/// <summary>
		/// Constructor initializing Pipe object 
		/// for given printer and port. Uses default timeouts 
		/// (5 secs for initialization and 45 secs for communication). 
		/// Registers no event handlers.
		/// </summary>
		/// <param name="printerName">Printer name to access</param>
		/// <param name="portName">Port name to access</param>
		public PipeAdaptor(string printerName, string portName) : 
			base(printerName, portName, 5000, 
				45000, null, null) { }

		/// <summary>
		/// Constructor initializing Pipe object 
		/// for given printer and port. Registers no event handlers.
		/// </summary>
		/// <param name="printerName">printer name</param>
		/// <param name="portName">port name</param>
		/// <param name="initializationTimeout">Initialization timeout (miliseconds)</param>
		/// <param name="sendReceiveTimeout">Maximum time (msec) to wait for response on "SendReceive" call.</param>
		public PipeAdaptor(string printerName, string portName, 
			int initializationTimeout, int sendReceiveTimeout) : 
			base(printerName, portName, 
				initializationTimeout, sendReceiveTimeout, null, null) { }

		/// <summary>
		/// Constructor initializing Pipe object for given printer and port.
		/// </summary>
		/// <param name="printerName">printer name</param>
		/// <param name="portName">port name</param>
		/// <param name="initializationTimeout">Initialization timeout (miliseconds)</param>
		/// <param name="sendReceiveTimeout">Maximum time (msec) to wait for response on "SendReceive" call.</param>
		/// <param name="sendHandler">SendCommandEventHandler reference</param>
		/// <param name="retryHandler">RetrySendCommandCommandEventHandler reference</param>
		public PipeAdaptor(string printerName, string portName, 
			int initializationTimeout, int sendReceiveTimeout, 
			SendCommandEventHandler sendHandler, RetrySendCommandCommandEventHandler retryHandler) : 
			base(printerName, portName, initializationTimeout, 
				sendReceiveTimeout, sendHandler, retryHandler) { }

		/// <summary>
		/// <para>Reserved empty constructor. Should not be called</para>
		/// </summary>
		public PipeAdaptor() { }

		#endregion

		#region Overridden Methods

		/// <summary>
		/// Send command to the adaptor
		/// </summary>
		/// <param name="command">Command string to send</param>
		protected override void Send(string command)
		{
			try
			{
				Debug("Send(): Command is " + command);
				WriteToStream(PreprocessCommand(command));
				Debug("Send(): Done. Command was " + command);
			}
			catch (Exception e)
			{
				Debug("Send(): CAUGHT EXCEPTION: ", e);
				throw;
			}
		}

		/// <summary>
		/// Asks the control pipe to close the currently opened port.
		/// </summary>
		protected override void DisconnectAdaptor()
		{
			// Only a data pipe has a port to close; on the control pipe nothing is sent.
			if (!CONTROL_PIPE_NAME.Equals(pipeName))
			{
				// Copied before SwitchPipe, because ConnectPipe overwrites pipeName with the
				// control pipe's name.
				string strPipeName = pipeName;

				SwitchPipe(CONTROL_PIPE_NAME);
				WritePipe(new LnmRequestClosePort(strPipeName));
			}
		}

		protected override void Init(string printerName, 
			string portName, int initializationTimeout)
		{
			ConnectPipe(CONTROL_PIPE_NAME);

			// ConnectPipe does not throw on failure; it disposes the handle and returns, so
			// failure shows up here.
			if (handle == null || handle.IsInvalid || handle.IsClosed)
			{
				Debug("Cannot connect to the pipe: " + pipeName);
				throw new PipeException(pipeName, "Cannot connect to the pipe");
			}

			// Marked connected before the open-port request, so the adaptor already counts as
			// connected while it waits for the reply.
			lock (connectionLocker)
			{
				this.IsConnected = true;
			}
			
			Debug("Sending initialization request to the control pipe");
			sendInitializationCommandToControlPipe(printerName, portName);
			
			// The read thread pulses this lock once it has switched to the data pipe. If no pulse
			// arrives within the timeout the adaptor is disposed. A switch completed before this
			// Wait starts is recorded in pipeSwitched, so a very fast reply is not missed.
			lock (initializationTimer) {
				if (!pipeSwitched && !Monitor.Wait(initializationTimer, initializationTimeout)) {
					Dispose();
					Debug("Init(): After writing initialization request to the control pipe. Throwing timout exception");
					throw new PipeException(pipeName);
				}
			}

			Debug("Init(): After writing initialization request to the control pipe. Initialization successful.");
			Debug("Init(): pipeName = " + pipeName);
		}

		/// <summary>
		/// Releases any unmanaged resources defined in derived classes.
		/// </summary>
		protected override void CleanupUnmanagedResources()
		{
			try
			{
				Debug("CleanupUnmanagedResources(): STARTED");
				Disconnect();

				// Wakes any thread waiting on timeoutDetectionLocker so it does not stay blocked
				// after the adaptor is torn down.
				lock (timeoutDetectionLocker)
				{
					Monitor.PulseAll(timeoutDetectionLocker);
				}

				DisconnectPipe();

				Debug("CleanupUnmanagedResources(): FINISHED");
			}
			catch (Exception e)
			{
				Debug("CleanupUnmanagedResources(): CAUGHT EXCEPTION: ", e); 
			}
		}

		#endregion
		#region Public methods

		/// <summary>
		/// Connects to specified Pipe.
		/// </summary>
		/// <param name="pipeName">Pipe name to connect to</param>
		public void ConnectPipe(string pipeName)
		{
			Debug("ConnectPipe() pipeName = " + pipeName);

			// Cleared first so the GetLastError value logged below belongs to this CreateFile
			// call.
			InteropUtils.SetLastError(0);

			// Set before the connection attempt, so pipeName holds the name even when the
			// connection fails.
			this.pipeName = pipeName;
			handle = InteropUtils.CreateFile(pipeName,
				InteropUtils.EFileAccess.GenericRead | InteropUtils.EFileAccess.GenericWrite,
				InteropUtils.EFileShare.None, IntPtr.Zero,
				InteropUtils.ECreationDisposition.OpenExisting,
				InteropUtils.EFileAttributes.Overlapped, IntPtr.Zero);

			Debug("GetLastError() = " + InteropUtils.GetLastError());

			if (handle.IsInvalid || handle.IsClosed)
			{
				Debug("Cannot connect to the pipe");
				DisconnectPipe();
				return;
			}
			Debug("Successully connected to the pipe " + pipeName);

			// Opened asynchronously to match the Overlapped flag on the handle. Each successful
			// connect starts its own read thread.
			stream = new FileStream(handle, FileAccess.ReadWrite, 
				BUFFER_SIZE, true);

			readThread = new Thread(ReadThreadRoutine);
			readThread.Start();
		}

		/// <summary>
		/// Sends the initialization command to control pipe.
		/// </summary>
		/// <param name="printerName">Name of the printer.</param>
		/// <param name="portName">Name of the port.</param>
		public void sendInitializationCommandToControlPipe(string printerName, string portName)
		{
			WritePipe(new LnmRequestOpenPort(printerName, portName));
		}

		#endregion

		#region Private/internal methods

		/// <summary>
		/// Lnm request to string
		/// </summary>
		/// <param name="command">Lnm request to send</param>
		void WritePipe(SerializableRequest command)
		{
			// Serialises an Lnm request object and sends it as UTF-8 text.
			WritePipe(Serealization.serialize(command));
		}

		/// <summary>
		/// Writes text to the pipe.
		/// </summary>
		/// <param name="command">Text to write.</param>
		void WritePipe(string command)
		{
			// Write errors, timeouts included, are only logged and never rethrown, so callers
			// cannot tell a failed write from a successful one.
			try
			{
				WriteToStream(command);
			}
			catch (TimeoutException)
			{
				Debug("Timeout error!");
			}	
			catch (Exception ex)
			{
				Debug(string.Format("Error! {0}", ex));
			}	
		}

		/// <summary>
		/// Writes text to the pipe and lets any error reach the caller.
		/// </summary>
		/// <param name="command">Text to write.</param>
		private void WriteToStream(string command)
		{
			lock (writeLocker)
			{
				Debug("sendCommand(): command = " + command);
				byte[] outBuffer = Encoding.UTF8.GetBytes(command);
				stream.Write(outBuffer, 0, outBuffer.Length);
				stream.Flush();
			}
		}

		/// <summary>
		/// Reconnects to pipe specified in Lnm response from control pipe
		/// </summary>
		/// <param name="pipeName">Lnm response text</param>
		void swichToCommandPipe(string pipeName)
		{
			Debug("swichToCommandPipe(): pipeName" + pipeName);
			// Holds the write lock for the whole switch, so no command can be written to the
			// stream while it is being replaced.
			lock (writeLocker) {
				SwitchPipe(pipeName);

				lock (initializationTimer)
				{
					Debug("swichToCommandPipe(): Pulsing initializationTimer");
					pipeSwitched = true;
					// Wakes the Init waiting on initializationTimer; this is the only place that
					// sends the success signal.
					Monitor.PulseAll(initializationTimer);
				}
			}
		}

		/// <summary>
		/// Switchs into new pipe
		/// </summary>
		/// <param name="pipeName">new pipe name</param>
		void SwitchPipe(string pipeName)
		{
			Debug("swichPipe(): pipeName = " + pipeName + " this.pipeName = " + this.pipeName);
			DisconnectPipe();

			ConnectPipe(pipeName);
		}

		/// <summary>
		/// Disconnects the pipe.
		/// </summary>
		void DisconnectPipe()
		{
			Debug("DisconnectPipe() started");

			try
			{
				if (readThread != null && readThread != Thread.CurrentThread)
				{
					// Interrupt only reaches a thread that is blocked in a wait or sleep. The
					// one-second sleep gives the reader time to leave before the stream is closed
					// under it.
					readThread.Interrupt();
					Thread.Sleep(1000);
				}

				if (stream != null)
				{
					stream.Close();
					Debug("DisconnectPipe() this.stream.Close()");

				}

				if (handle != null)
				{
					handle.Close();
					handle.Dispose();
					Debug("Disconnected");
				}
			}
			catch (Exception ex) 
			{
				Debug("diconnect(): Exception caught: " + ex.Message);
			}

			Debug("DisconnectPipe() completed");
		}

		/// <summary>
		/// Checks if the Lnm response is on port open request
		/// </summary>
		/// <param name="response">Response text</param>
		/// <returns>True if reponse is on port open, otherwise - false</returns>
		bool isOpenPortResponse(string response)
		{
			// Both tags must fall inside the same read chunk; if the reply is split across reads
			// it is not recognised.
			return !string.IsNullOrEmpty(response) && response.Contains("<lnm:LnmResponse>") && response.Contains("<lnm:lnm_open_port>");
		}
		
		/// <summary>
		/// Parses port name from Lnm response
		/// </summary>
		/// <param name="response">Lnm response</param>
		/// <returns>Port name</returns>
		string parsePipeName(string response)
		{
			const string strStart = "<lnm:data_pipe>";
			const string strEnd = "</lnm:data_pipe>";
			
			// Assumes both tags are present. If the start tag is missing, IndexOf returns -1 and
			// Substring either fails or returns the wrong text.
			return response.Substring(response.IndexOf(strStart) + strStart.Length,
					response.IndexOf(strEnd) - (response.IndexOf(strStart) + strStart.Length));
		}

		/// <summary>
		/// Pre-processes the command
		/// </summary>
		/// <param name="command">Command to process</param>
		/// <returns>Command string with escapes</returns>
		string PreprocessCommand(string command)
		{
			string strCommand = command;

			// Only commands starting with "@" (printer job-language) are wrapped in the escape
			// sequence and terminated with NUL. Any other text is sent unchanged.
			if (command.StartsWith("@"))
			{ 
				strCommand = "\x1b%-12345X" + command + "\r\n\x1b%-12345X\0";
			}

			return strCommand;
		}

		/// <summary>
		/// Check whether the pipe exists or could be created.
		/// </summary>
		/// <returns>true if it does, false if it doesn't.</returns>
		public static bool isPipeExists()
		{
			Log.Debug("PipeAdaptor isPipeExists() start check");

			// Probes the control pipe by opening it and closing it again right away; any failure
			// counts as absent.
			bool result = false;
			SafeFileHandle handle = null;

			try
			{
				handle = CreateFile(CONTROL_PIPE_NAME, EFileAccess.GenericRead | EFileAccess.GenericWrite,
					EFileShare.None, IntPtr.Zero,
					ECreationDisposition.OpenExisting, EFileAttributes.Overlapped, IntPtr.Zero);

				result = handle != null && !handle.IsInvalid && !handle.IsClosed;
			}
			catch (Exception e)
			{
				Log.Debug("PipeAdaptor isPipeExists() Exception Caught: ", e);
				result = false;
			}
			finally
			{
				if (handle != null)
				{
					handle.Close();
					handle.Dispose();
				}
			}

			Log.Debug("PipeAdaptor isPipeExists() result = " + result);

			return result;
		}

		#endregion

		/// <summary>
		/// Pipe read thread routine.
		/// Reads data from the pipe.
		/// </summary>
		private void ReadThreadRoutine()
		{
			try
			{
				Debug("ReadThreadRoutine() started");

				byte[] buffer = new byte[BUFFER_SIZE];

				while (true)
				{
					int bytesRead = 0;
					
					try
					{
						lock (readLocker)
						{
							if (handle == null || handle.IsInvalid || handle.IsClosed)
							{
								throw new PipeException(pipeName, "Cannot read from the pipe, pipe"
									+ " disconnected (" + pipeName + ")");
							}

							bool isTruncated = false;
							Debug("ReadThreadRoutine() before Read");
							bytesRead = stream.Read(buffer, 0, BUFFER_SIZE);
							Debug("ReadThreadRoutine() bytesRead = " + bytesRead);
							// A full buffer means the reply may continue in the next read.
							isTruncated = bytesRead == BUFFER_SIZE;

							// Zero bytes means the server end has closed the pipe, so this reader
							// stops.
							if (bytesRead == 0)
							{
								Debug("ReadThreadRoutine() Server has disconnected");
								break;
							}

							if (handle == null || handle.IsInvalid)
							{
								throw new PipeException(pipeName, "Cannot read from the pipe, pipe"
									+ " disconnected (" + pipeName + ")");
							}

							string responsePart = Encoding.UTF8.GetString(buffer, 0, bytesRead);

							Debug("ReadThreadRoutine() responsePart = " + responsePart);

							// A private copy is passed on, because the shared buffer is reused by
							// the next read while UpdateStatus runs on the thread pool.
							byte[] bufferClone = new byte[bytesRead];
							Array.Copy(buffer, bufferClone, bytesRead);

							if (isTruncated)
							{
								Debug("ReadCallback(): Response is truncated.");
							}

							// Once the port is open the reader moves to the data pipe and exits.
							// The new pipe gets its own reader from ConnectPipe.
							if (isOpenPortResponse(responsePart))
							{
								Debug("ReadCallback(): swichToCommandPipe");
								swichToCommandPipe(parsePipeName(responsePart));
								break;
							}

							Debug("ReadCallback(): responsePart is " + responsePart);
							partialResponse += responsePart;

							// Truncated chunks are only checked for job markers; matching waits
							// until the whole reply has arrived.
							if (isTruncated)
							{
								Debug("ReadCallback(): Response is incomplete");
								CheckForJobMarker(bufferClone); // check markers
								continue;
							}

							if (!string.IsNullOrEmpty(recentCommand))
							{
								// For KSETOBJ commands the reply is compared only with the text
								// before "KSETOBJ". An index of 0 falls through to a full-prefix
								// match instead.
								int index = recentCommand.IndexOf("KSETOBJ");
								if (index > 0)
								{
									Debug("ReadCallback(): response to KSETOBJ");
									string expected = recentCommand.Substring(0, index);

									if (expected.Length > 0 && partialResponse.StartsWith(expected))
									{
										Debug("ReadCallback(): Response is matching recent KSETOBJ request");
										lock (sendReceiveLocker)
										{
											Debug("ReadCallback(): Setting recentResponse to " + partialResponse);
											recentResponse = partialResponse;

											// isTruncated is always false here, because truncated
											// chunks continue before this point, so the form feed
											// is never appended.
											if (isTruncated)
											{
												recentResponse += "\f";
											}

											Debug("ReadCallback(): Pulsing sendReceiveLocker");
											Monitor.PulseAll(sendReceiveLocker);
										}
									}
								}
								else if (partialResponse.StartsWith(recentCommand))
								{
									Debug("ReadCallback(): Response is matching recent request");
									lock (sendReceiveLocker)
									{
										Debug("ReadCallback(): Setting recentResponse to " + partialResponse);
										recentResponse = partialResponse;

										if (isTruncated)
										{
											recentResponse += "\f";
										}

										Debug("ReadCallback(): Pulsing sendReceiveLocker");
										Monitor.PulseAll(sendReceiveLocker);
									}
								}
							}

							// Unsolicited status updates go to UpdateStatus on the thread pool, so
							// the reader keeps going. Every other reply is checked for job
							// markers.
							if (partialResponse.StartsWith("@PJL USTATUS"))
							{
								Debug("ReadCallback(): Updating status");
								ThreadPool.QueueUserWorkItem(new WaitCallback(UpdateStatus), bufferClone);
							}
							else
								CheckForJobMarker(bufferClone);

							// Cleared after every complete reply, whether or not it matched a
							// request.
							partialResponse = "";
							Debug("ReadCallback(): FINISHED");
						}
					}
					catch (Exception e)
					{
						Debug("ReadThreadRoutine() Read error", e);
						break;
					}
				}
			}
			catch (ThreadInterruptedException e)
			{
				Debug("ReadThreadRoutine(): CAUGHT ThreadInterruptedException: ", e);
			}
			catch (Exception e)
			{
				Debug("ReadThreadRoutine(): CAUGHT EXCEPTION: ", e);
			}
			finally
			{
				partialResponse = "";
				
				Debug("ReadThreadRoutine() end");
			}
		}

	}

	/// <summary>
	/// Exception for Pipe communication errors
	/// </summary>
	class PipeException : Exception {
		/// <summary>
		/// pipe name
		/// </summary>
		public string PipeName { get; set; }

		/// <summary>
		/// Exception constructor
		/// </summary>
		/// <param name="pipeName">Pipe name assotiated with exception</param>
		public PipeException(string pipeName) {
			PipeName = pipeName;
		}

		/// <summary>
		/// Exception constructor
		/// </summary>
		/// <param name="pipeName">Pipe name assotiated with exception</param>
		/// <param name="message">Exception message</param>
		public PipeException(string pipeName, string message) : base(message) {
			PipeName = pipeName;
		}
	}
}

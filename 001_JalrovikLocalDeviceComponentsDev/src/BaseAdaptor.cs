using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using Microsoft.Win32.SafeHandles;

namespace Jalrovik.LocalDeviceComponents.DeviceAccessor
{
	/// <summary>
	/// The common part of the adaptors: connection state, the send/receive handshake with the
	/// read thread (recentCommand, recentResponse, sendReceiveLocker), the reply cache and the
	/// printer status from unsolicited "@PJL USTATUS" replies.
	/// </summary>
	public abstract class BaseAdaptor : InteropUtils, IAdaptor
	{
		[DllImport("kernel32.dll", SetLastError = true, CharSet = CharSet.Auto)]
		public static extern SafeFileHandle CreateMailslot(string lpName, uint nMaxMessageSize, uint lReadTimeout, IntPtr lpSecurityAttributes);

		protected readonly object connectionLocker = new object();
		protected readonly object sendReceiveLocker = new object();
		protected readonly object timeoutDetectionLocker = new object();
		protected string recentCommand;
		protected string recentResponse;

		private readonly Dictionary<string, KeyValuePair<DateTime, string>> cache = new Dictionary<string, KeyValuePair<DateTime, string>>();
		private long cacheExpiration;
		private readonly int sendReceiveTimeout;
		private readonly string handle = Guid.NewGuid().ToString();
		private string status = "";
		private string panelMessage = "";
		private bool disposed;

		public event SendCommandEventHandler sendCommandEvent;
		public event RetrySendCommandCommandEventHandler retrySendCommandCommandEvent;

		protected BaseAdaptor() { }

		/// <summary>
		/// Registers the handlers that are not null, then connects through Init.
		/// </summary>
		protected BaseAdaptor(string printerName, string portName, int initializationTimeout,
			int sendReceiveTimeout, SendCommandEventHandler sendHandler, RetrySendCommandCommandEventHandler retryHandler)
		{
			PrinterName = printerName;
			PortName = portName;
			this.sendReceiveTimeout = sendReceiveTimeout;
			if (sendHandler != null) sendCommandEvent += sendHandler;
			if (retryHandler != null) retrySendCommandCommandEvent += retryHandler;
			Init(printerName, portName, initializationTimeout);
		}

		protected abstract void Init(string printerName, string portName, int initializationTimeout);
		protected abstract void Send(string command);
		protected abstract void DisconnectAdaptor();
		protected abstract void CleanupUnmanagedResources();

		public string PortName { get; private set; }
		public string PrinterName { get; private set; }
		public string Handle { get { return handle; } }
		public bool IsConnected { get; set; }
		public string Status { get { return status; } }
		public string PanelMessage { get { return panelMessage; } }

		/// <summary>
		/// The PAGECOUNT the printer gives to "@PJL INFO PAGECOUNT"; 0 when it gives none.
		/// </summary>
		public int TotalPrintedPages
		{
			get
			{
				string response = CachedSendReceive("@PJL INFO PAGECOUNT") ?? "";
				string[] lines = response.Split(new[] { '\r', '\n', '\f' }, StringSplitOptions.RemoveEmptyEntries);
				int pages;
				for (int i = lines.Length - 1; i > 0; i--)
				{
					string value = lines[i].Trim();
					if (value.StartsWith("PAGECOUNT=")) value = value.Substring("PAGECOUNT=".Length);
					if (int.TryParse(value, out pages)) return pages;
				}
				return 0;
			}
		}

		/// <summary>
		/// Gives a reply younger than the cache expiration from the cache; else sends the command
		/// and waits for the read thread's matching reply, once more after a timeout. Returns
		/// null when no reply comes.
		/// </summary>
		public string CachedSendReceive(string command)
		{
			lock (cache)
			{
				KeyValuePair<DateTime, string> entry;
				if (cache.TryGetValue(command, out entry) && DateTime.Now < entry.Key)
					return entry.Value;
			}

			string response = SendReceive(command);
			if (response == null)
			{
				if (retrySendCommandCommandEvent != null) retrySendCommandCommandEvent(command);
				response = SendReceive(command);
			}

			if (response != null)
			{
				lock (cache)
				{
					cache[command] = new KeyValuePair<DateTime, string>(DateTime.Now.AddMilliseconds(cacheExpiration), response);
				}
			}
			return response;
		}

		private string SendReceive(string command)
		{
			if (sendCommandEvent != null) sendCommandEvent(command);
			lock (sendReceiveLocker)
			{
				recentCommand = command;
				recentResponse = null;
				Send(command);
				Monitor.Wait(sendReceiveLocker, sendReceiveTimeout);
				recentCommand = null;
				return recentResponse;
			}
		}

		public void ClearCache()
		{
			lock (cache)
			{
				cache.Clear();
			}
		}

		public void RefreshCache()
		{
			ClearCache();
			cacheExpiration = 0;
		}

		public void SetCacheExpiration(long milliseconds)
		{
			cacheExpiration = milliseconds;
		}

		protected void Debug(string message)
		{
			Log.Debug(GetType().Name + " [" + PrinterName + "/" + PortName + "] " + message);
		}

		protected void Debug(string message, Exception e)
		{
			Log.Debug(GetType().Name + " [" + PrinterName + "/" + PortName + "] " + message, e);
		}

		/// <summary>
		/// A finished job ("@PJL USTATUS JOB" with END) changes the page count, so the cached
		/// replies are dropped; a status part inside the chunk goes to UpdateStatus.
		/// </summary>
		protected void CheckForJobMarker(byte[] data)
		{
			string text = Encoding.UTF8.GetString(data);
			int index = text.IndexOf("@PJL USTATUS");
			if (index < 0) return;
			text = text.Substring(index);
			if (text.StartsWith("@PJL USTATUS JOB") && text.Contains("END"))
				ClearCache();
			UpdateStatus(Encoding.UTF8.GetBytes(text));
		}

		/// <summary>
		/// Takes CODE= as the status and DISPLAY= as the panel message from an unsolicited
		/// "@PJL USTATUS DEVICE" reply (byte[]).
		/// </summary>
		protected void UpdateStatus(object state)
		{
			try
			{
				foreach (string line in Encoding.UTF8.GetString((byte[])state).Split('\r', '\n', '\f'))
				{
					if (line.StartsWith("CODE="))
						status = line.Substring("CODE=".Length).Trim();
					else if (line.StartsWith("DISPLAY="))
						panelMessage = line.Substring("DISPLAY=".Length).Trim().Trim('"');
				}
			}
			catch (Exception e)
			{
				Debug("UpdateStatus(): CAUGHT EXCEPTION: ", e);
			}
		}

		/// <summary>
		/// Closes the port once; later calls do nothing.
		/// </summary>
		protected void Disconnect()
		{
			lock (connectionLocker)
			{
				if (!IsConnected) return;
				DisconnectAdaptor();
				IsConnected = false;
			}
		}

		public void Dispose()
		{
			if (disposed) return;
			disposed = true;
			CleanupUnmanagedResources();
			GC.SuppressFinalize(this);
		}
	}
}

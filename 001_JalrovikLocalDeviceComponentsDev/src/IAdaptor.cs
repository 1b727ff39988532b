using System;

/**
 * \file IAdaptor.cs Interface definition file
 */
namespace Jalrovik.LocalDeviceComponents.DeviceAccessor
{

	/// <summary>
	/// <para>Adaptor interface</para>
	/// </summary>
	public interface IAdaptor : IDisposable
	{
		/// <summary>
		/// Gets PortName associated with this adaptor.
		/// </summary>
		string PortName { get; }

		/// <summary>
		/// Gets printer name.
		/// </summary>
		string PrinterName { get; }
		
		/// <summary>
		/// Gets adaptor handle.
		/// </summary>
		string Handle { get; }

		/// <summary>
		/// Gets or sets flag indicating whether the adaptor is connected.
		/// </summary>
		bool IsConnected { get; set; }

		/// <summary>
		/// Gets printer status.
		/// </summary>
		string Status { get; }

		/// <summary>
		/// Gets panel message.
		/// </summary>
		string PanelMessage { get; }

		/// <summary>
		/// Gets total printed pages
		/// </summary>
		int TotalPrintedPages { get; }

		/// <summary>
		/// <para>Sends a command to the printer and receive response.</para>
		/// <param name="command">string: command to send</param>
		/// <returns>string: response received</returns>
		/// </summary>
		string CachedSendReceive(string command);

		/// <summary>
		/// <para>Clears the reply cache.</para>
		/// </summary>
		void ClearCache();

		/// <summary>
		/// <para>Resets the response string cache to its initial state.</para>
		/// </summary>
		void RefreshCache();

		/// <summary>
		/// Sets caching time for cache entries.
		/// </summary>
		/// <param name="milliseconds">Caching time in milliseconds.</param>
		void SetCacheExpiration(long milliseconds);
		
		/// <summary>
		/// Occurs before any Send method is about to be executed.
		/// </summary>
		event SendCommandEventHandler sendCommandEvent;

		/// <summary>
		/// Occurs after attempt to send command has failed.
		/// </summary>
		event RetrySendCommandCommandEventHandler retrySendCommandCommandEvent;
	}


	/// <summary>
	/// Event handlers declarations.
	/// </summary>
	public delegate void SendCommandEventHandler(string command);
	
	/// <summary>
	/// Event handlers declarations.
	/// </summary>
	public delegate void RetrySendCommandCommandEventHandler(string command);

}

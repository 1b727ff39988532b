using System.Collections.Generic;
using System.Text;
using System.Xml;

namespace Jalrovik.LocalDeviceComponents.DeviceAccessor
{
	/// <summary>
	/// A request to the language monitor's control pipe. Its element names mirror the reply that
	/// PipeAdaptor parses (lnm:LnmResponse, lnm:lnm_open_port, lnm:data_pipe).
	/// </summary>
	public abstract class SerializableRequest
	{
		internal abstract string Name { get; }
		internal readonly List<KeyValuePair<string, string>> Fields = new List<KeyValuePair<string, string>>();
	}

	public class LnmRequestOpenPort : SerializableRequest
	{
		public LnmRequestOpenPort(string printerName, string portName)
		{
			Fields.Add(new KeyValuePair<string, string>("printer_name", printerName));
			Fields.Add(new KeyValuePair<string, string>("port_name", portName));
		}

		internal override string Name { get { return "lnm_open_port"; } }
	}

	public class LnmRequestClosePort : SerializableRequest
	{
		public LnmRequestClosePort(string dataPipe)
		{
			Fields.Add(new KeyValuePair<string, string>("data_pipe", dataPipe));
		}

		internal override string Name { get { return "lnm_close_port"; } }
	}

	public static class Serealization
	{
		public const string LnmNamespace = "urn:lnm";

		/// <summary>
		/// Writes the request as &lt;lnm:LnmRequest&gt;&lt;lnm:name&gt;fields&lt;/lnm:name&gt;&lt;/lnm:LnmRequest&gt;.
		/// </summary>
		public static string serialize(SerializableRequest request)
		{
			StringBuilder text = new StringBuilder();
			using (XmlWriter writer = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true }))
			{
				writer.WriteStartElement("lnm", "LnmRequest", LnmNamespace);
				writer.WriteStartElement("lnm", request.Name, LnmNamespace);
				foreach (KeyValuePair<string, string> field in request.Fields)
					writer.WriteElementString("lnm", field.Key, LnmNamespace, field.Value);
				writer.WriteEndElement();
				writer.WriteEndElement();
			}
			return text.ToString();
		}
	}
}

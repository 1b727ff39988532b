using System;

namespace Activation
{
    /// <summary>
    /// Minimally represents a remote server by decomposing its URL address into useful components.
    /// </summary>
    public struct ServerInfo
    {
        /// <summary>
        /// Instantiates some fields and properties by decomposing my <paramref name="serverAddress"/>
        /// </summary>
        /// <param name="serverAddress">The URL of the remote server. May optionally include the scheme.</param>
        public ServerInfo(string serverAddress)
            : this()
        {
            // Routes through the Url setter so every derived field is filled from one parse; the
            // this() call above zeroes all fields first, as a struct constructor requires.
            Url = serverAddress;
        }

        private string _url;
        /// <summary>
        /// Gets and sets my server address. Populates fields.
        /// </summary>
        public string Url
        {
            get { return _url; }
            // The setter never assigns _url directly; PopulateServerInfo stores it in its finally
            // block, even when parsing throws.
            set { PopulateServerInfo(value); }
        }

        /// <summary>
        /// Gets the match hostname component of my <see cref="Url"/>
        /// </summary>
        public string Hostname { get; private set; }
        /// <summary>
        /// Gets the opposite hostname with respect to the "www" subdomain.
        /// </summary>
        public string InverseHostname { get; private set; }

        private string _path;
        /// <summary>
        /// The Path component of my <see cref="Url"/>
        /// </summary>
        public string Path
        {
            get { return _path; }

            set
            {
                // Normalizes the supplied path through UriBuilder, then rebuilds URL from the
                // current components so URL picks up the new path.
                UriBuilder builder = new UriBuilder(Protocol, Hostname, Port, value);
                _path = builder.Path;
                if (!string.IsNullOrEmpty(_url))
                    URL = builder.ToString();
            }
        }

        private int _port;
        /// <summary>
        /// The Port componet of my <see cref="Url"/>
        /// </summary>
        public int Port { get { return _port; } private set { _port = (value <= 0) ? 80 : value; } }
        /// <summary>
        /// The Protocol scheme of my <see cref="Url"/> like "http" or "https".
        /// </summary>
        public string Protocol { get; private set; }

        /// <summary>
        /// The reconstituted URL. Note this does NOT include query string.
        /// </summary>
        public string URL { get; private set; }

        private void PopulateServerInfo(string ServerAddress)
        {
            try
            {
                if (!string.IsNullOrEmpty(ServerAddress))
                {
                    UriBuilder builder = new UriBuilder(ServerAddress);
                    Hostname = builder.Host ?? string.Empty;
                    InverseHostname = !Hostname.StartsWith("www.") ? "www." + Hostname : Hostname.Substring("www.".Length);
                    Port = builder.Port;
                    Protocol = builder.Scheme ?? "http";

                    // A bare "/" path keeps any path set earlier instead of overwriting it.
                    if (builder.Path.Length > 1)
                        _path = builder.Path;

                    builder.Path = Path;
                    URL = builder.ToString();
                }
            }
            catch (Exception ex)
            {
                PfeConnection.log.ErrorFormat("Error [PopulateServerInfo]: {0}", ex.Message);
                PfeConnection.log.Error(ex.StackTrace);
            }
            finally
            {
                // Runs even on failure, so Url always echoes the last value given while the other
                // fields may keep older values.
                _url = ServerAddress;
            }
        }
    }
}

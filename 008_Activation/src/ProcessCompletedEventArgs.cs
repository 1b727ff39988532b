using System;
using System.ComponentModel;

namespace Activation
{
    /// <summary>
    /// The result of a finished web-service call, as ServerEventHandler passes it.
    /// </summary>
    public class ProcessCompletedEventArgs : AsyncCompletedEventArgs
    {
        private object[] results;

        internal ProcessCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState)
            : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public string Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                return (string)this.results[0];
            }
        }
    }
}

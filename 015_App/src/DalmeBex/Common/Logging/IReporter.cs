namespace DalmeBex.Common.Logging
{
    /// <summary>
    /// The project's logger (New Logger(name, category)) under the name this part uses.
    /// </summary>
    public class IReporter : Logger
    {
        public IReporter(string name, string category)
            : base(name, category)
        {
        }
    }
}

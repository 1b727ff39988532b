/*
 * Enumerates three internal server roles with the fixed values 0, 1 and 2.
 */
namespace Activation
{
    internal enum ServerRole
    {
        Primary = 0,
        Secondary = 1,
        Backup = 2
    }
}

/*
 * Defines a parameterless marker attribute with no data, usable on classes, methods and
 * assemblies.
 */
using System;

namespace Activation
{
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Method | AttributeTargets.Assembly)]
    internal sealed class ServerAttribute : Attribute
    {
        public ServerAttribute()
        {
        }
    }
}

/*
 * Empty attribute for assemblies, classes and methods; it carries no data.
 */
using System;

namespace NetworkAddressing
{
    [AttributeUsage(AttributeTargets.Assembly | AttributeTargets.Class | AttributeTargets.Method)]
    public sealed class MarkerAttribute : Attribute
    {
    }
}

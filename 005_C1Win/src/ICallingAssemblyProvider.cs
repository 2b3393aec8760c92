/*
 * Declares a single-method contract for obtaining an Assembly object.
 */
using System.Reflection;

namespace C1.Win
{
    internal interface ICallingAssemblyProvider
    {
        Assembly GetCallingAssembly();
    }
}

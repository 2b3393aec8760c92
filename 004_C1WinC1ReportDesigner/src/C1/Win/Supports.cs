/*
 * Declares two internal support interfaces, one returning a calling assembly and one returning
 * runtime support text, and an enum of license subtypes numbered 0 to 7.
 */
using System.Reflection;
using System.ComponentModel;

namespace C1.Win
{
    #region Support Interfaces

    internal interface IC1LibrarySupport
    {
        Assembly GetCallingAssembly();
    }

    internal interface IC1RuntimeSupport
    {
        string GetRuntimeSupportInfo();
    }

    #endregion

    #region License Subtypes

    internal enum LicenseSubtype
    {
        Beta = 0,
        Evaluation = 1,
        Product = 2,
        Studio = 3,
        StudioEnterprise = 4,
        HostProduct = 5,
        Internal = 6,
        GCLicense = 7,
    }

    #endregion
}

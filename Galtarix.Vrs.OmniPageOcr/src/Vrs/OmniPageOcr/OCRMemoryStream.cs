/*
 * Declares two enums: kinds of setting value and kinds of document password.
 */
using System;

namespace Galtarix.Vrs.OmniPageOcr
{
    public enum SettingType
    {
        Int,
        Long,
        String
    }

    public enum UserPasswordType
    {
        DocumentOpenPassword,
        DocumentPermissionsPassword
    }
}

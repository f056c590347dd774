/*
 * Declares the architecture, module and license choices as enums; the module names also serve as
 * config keys.
 */
namespace RALSAZO_User
{
    internal enum ArchType
    {
        x64 = 0,
        x86 = 1,
    }

    internal enum RalratoModuleType
    {
        ESP_Proxy = 0,
        ESP_UserARP = 1,
        ESP_UserPrinter = 2,
        ESP_UserDrive = 3,
    }

    internal enum LicenseType
    {
        Invalid = 0,
        Valid = 1,
    }
}

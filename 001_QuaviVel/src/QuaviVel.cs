/*
 * Declares named values shared by the namespace: a two-state license result, the module kinds,
 * processor architecture, and a subset of Win32 system error codes with their numbers. The enums
 * carry no logic, only names for integer values.
 */
using System.Collections.Concurrent;
using Microsoft.Win32;
using System.Windows.Forms;
using System.Security;
using System.Security.Principal;
using System.Management;
using System.DirectoryServices;
using System.DirectoryServices.AccountManagement;

namespace QuaviVel
{
    /// <summary>
    /// Explicit values pin Invalid to 0 and Valid to 1, so casting the integer 0 gives Invalid and
    /// 1 gives Valid.
    /// </summary>
    internal enum LicenseType
    {
        Invalid = 0,
        Valid = 1
    }

    /// <summary>
    /// No member has an explicit value, so they count up from 0 in declared order (ESP_NIC is 0,
    /// ESP_Volume is 12). Inserting a member mid-list shifts every later value.
    /// </summary>
    internal enum RalratoModuleType
    {
        ESP_NIC,
        ESP_Proxy,
        ESP_CM12Package,
        ESP_CM12Application,
        ESP_LocalUser,
        ESP_LocalGroup,
        ESP_SQL,
        ESP_Database,
        ESP_Share,
        ESP_SharePerm,
        ESP_IIS6,
        ESP_IIS7,
        ESP_Volume

    }

    /// <summary>
    /// Implicit numbering makes x64 equal 0 and x86 equal 1.
    /// </summary>
    internal enum ArchType
    {
        x64,
        x86
    }

    /// <summary>
    /// Values are the standard Win32 error numbers and are not contiguous. Numbers such as 35, 37
    /// and 40 to 49 have no member, so casting them yields an unnamed value.
    /// </summary>
    internal enum SystemError
    {

        ERROR_SUCCESS = 0,
        ERROR_INVALID_FUNCTION = 1,
        ERROR_FILE_NOT_FOUND = 2,
        ERROR_PATH_NOT_FOUND = 3,
        ERROR_TOO_MANY_OPEN_FILES = 4,
        ERROR_ACCESS_DENIED = 5,
        ERROR_INVALID_HANDLE = 6,
        ERROR_ARENA_TRASHED = 7,
        ERROR_NOT_ENOUGH_MEMORY = 8,
        ERROR_INVALID_BLOCK = 9,
        ERROR_BAD_ENVIRONMENT = 10,
        ERROR_BAD_FORMAT = 11,
        ERROR_INVALID_ACCESS = 12,
        ERROR_INVALID_DATA = 13,
        ERROR_OUTOFMEMORY = 14,
        ERROR_INVALID_DRIVE = 15,
        ERROR_CURRENT_DIRECTORY = 16,
        ERROR_NOT_SAME_DEVICE = 17,
        ERROR_NO_MORE_FILES = 18,
        ERROR_WRITE_PROTECT = 19,
        ERROR_BAD_UNIT = 20,
        ERROR_NOT_READY = 21,
        ERROR_BAD_COMMAND = 22,
        ERROR_CRC = 23,
        ERROR_BAD_LENGTH = 24,
        ERROR_SEEK = 25,
        ERROR_NOT_DOS_DISK = 26,
        ERROR_SECTOR_NOT_FOUND = 27,
        ERROR_OUT_OF_PAPER = 28,
        ERROR_WRITE_FAULT = 29,
        ERROR_READ_FAULT = 30,
        ERROR_GEN_FAILURE = 31,
        ERROR_SHARING_VIOLATION = 32,
        ERROR_LOCK_VIOLATION = 33,
        ERROR_WRONG_DISK = 34,
        ERROR_SHARING_BUFFER_EXCEEDED = 36,
        ERROR_HANDLE_EOF = 38,
        ERROR_HANDLE_DISK_FULL = 39,
        ERROR_NOT_SUPPORTED = 50,
        ERROR_NOT_AUTHENTICATED = 1244
    }

}

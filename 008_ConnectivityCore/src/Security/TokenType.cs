/*
 * Internal token kinds; Static is 0, so default values read as Static.
 */
namespace Connectivity.Core.Security
{
    internal enum TokenType
    {
        Static,
        Session        
    }
}

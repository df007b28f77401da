/*
 * Flags enum in which Required aliases CADToItem, so both equal 1.
 */
using System;

namespace Connectivity.Core.Objects
{
    [Flags]
    public enum SupportedMapping
    {
        CADToItem= 1,
        ItemToCAD=2,       
        Required = CADToItem,
    }
}

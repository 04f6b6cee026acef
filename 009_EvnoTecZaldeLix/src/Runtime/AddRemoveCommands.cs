/*
 * Defines numeric codes for angle and distance display formats, declared out of numeric order.
 */
using System;

namespace EvnoTec.ZaldeLix.Runtime
{
    public enum AngularUnitFormat
    {
        /// <summary>
        /// Current is -1, outside every nonnegative format code in this enum.
        /// </summary>
        Current = -1,
        Surveyor = 4,
        Radians = 3,
        Grads = 2,
        DegreesMinutesSeconds = 1,
        Degrees = 0,
    }

    public enum DistanceUnitFormat
    {
        Current = -1,
        Decimal = 2,
        Scientific = 1,
        Fractional = 5,
        Engineering = 3,
        Architectural = 4
    }
}

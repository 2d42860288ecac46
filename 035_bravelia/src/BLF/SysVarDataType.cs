/*
 * Integer codes, numbered from one, for scalar, string and array value kinds.
 */
using System;

namespace bravelia.BLF {

    public enum SysVarDataType : int {
        Double = 1,
        Long = 2,
        String = 3,
        DoubleArray = 4,
        LongArray = 5,
        LongLong = 6,
        ByteArray = 7
    }
}

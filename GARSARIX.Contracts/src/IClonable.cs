/*
 * Adds a strongly typed Clone to ICloneable, whose own Clone returns object.
 */
using System;

namespace GARSARIX.Contracts
{
    public interface IClonable<T> : ICloneable
    {
        T Clone();
    }
}

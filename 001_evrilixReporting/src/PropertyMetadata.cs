/*
 * Describes a member through its MemberInfo, a flag saying whether it is a field, and its Type.
 */
using System;
using System.Reflection;

namespace evrilix.Reporting
{
    internal struct PropertyMetadata
    {
        public MemberInfo Info;
        public bool IsField;
        public Type Type;
    }
}

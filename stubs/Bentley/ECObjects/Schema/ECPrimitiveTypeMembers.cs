// Stand-in for the host's IECPrimitiveType.NativeCLRType, given as an extension property so the stand-in's primitive types
// need no new member: a lightweight primitive type's own CLR type, else the CLR type of the EC primitive type's name
// (double, int, boolean, string, long, dateTime, point3d, binary); null for a name it does not know.
using System;

namespace Bentley.ECObjects.Schema
{
    public static class ECPrimitiveTypeMembers
    {
        extension(IECPrimitiveType type)
        {
            public Type NativeCLRType
            {
                get
                {
                    Lightweight.LightweightPrimitiveType lightweight = type as Lightweight.LightweightPrimitiveType;
                    if (lightweight != null)
                        return lightweight.NativeCLRType;
                    switch (type.Name)
                    {
                        case "double": return typeof(double);
                        case "int": return typeof(int);
                        case "boolean": return typeof(bool);
                        case "string": return typeof(string);
                        case "long": return typeof(long);
                        case "dateTime": return typeof(DateTime);
                        case "point3d": return typeof(Bentley.GeometryNET.DPoint3d);
                        case "binary": return typeof(byte[]);
                        default: return null;
                    }
                }
            }
        }
    }
}
